''' <summary>
''' Debug output and error handling for the form. frmMain keeps one instance and calls none
''' of its members yet.
''' </summary>
Friend Class Debugging
End Class
