''' <summary>
''' The account RDT works with on the remote PCs, the PC in use and what the jobs learn of it.
''' A Module, so that the pieces of Form5 reach these members with or without the module's name.
''' </summary>
Public Module GlobalVariables
    Public username As String = ""
    Public password As String = ""
    Public domain As String = ""
    Public txtpcname As String = ""
    Public MachineName As String = ""
    Public SIDKEY As String = ""
    Public LoggedOnUserNameOnly As String = ""
    Public DetectedAPPVVersion As String = ""
    Public TEMPDIR As String = System.IO.Path.GetTempPath().TrimEnd(System.IO.Path.DirectorySeparatorChar)
    Public Waitforcopy As Boolean
End Module
