Option Strict Off
Option Explicit On

' Global: with RootNamespace NorreVia a plain namespace would become NorreVia.DranoNia and hide
' the DranoNia namespace of the update library.
Namespace Global.DranoNia.VBASubsAndFuncs

    Public Class FileHasher

        ''' <summary>
        ''' The lower-case hex MD5 of a file.
        ''' </summary>
        Public Shared Function GetMD5(strFile As String) As String
            Using objMD5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create(), fsIn As IO.FileStream = IO.File.OpenRead(strFile)
                Return BitConverter.ToString(objMD5.ComputeHash(fsIn)).Replace("-", "").ToLowerInvariant()
            End Using
        End Function

    End Class

End Namespace
