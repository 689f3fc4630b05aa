' Converts between absolute paths and paths relative to a base folder: GetRelativePath uses the
' Windows shlwapi PathRelativePathTo call.
Imports System.IO
Imports System.Text

Module rPath
  Declare Auto Function PathRelativePathTo Lib "shlwapi.dll" (ByVal pszPath As StringBuilder, _
  ByVal pszFrom As String, ByVal dwAttrFrom As Int32, ByVal pszTo As String, ByVal dwAttrTo As Int32) As Boolean

  Public Function GetRelativePath(ByVal base As String, ByVal absolute As String) As String
    Const MAX_PATH As Int32 = 260
    Dim Rel As New StringBuilder(MAX_PATH)

    PathRelativePathTo(Rel, base, FileAttributes.Directory, absolute, FileAttributes.Directory)
    Return Rel.ToString
  End Function

  Public Function GetAbsolutePath(ByVal base As String, ByVal path As String) As String
    ' Only a ".\" prefix is expanded, so "..\x" is returned unchanged.
    If Left(path, 2) = ".\" Then path = base + Mid(path, 2)
    Return path
  End Function
End Module
