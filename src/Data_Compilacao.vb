' Returns the link timestamp stored in an assembly's PE header, converted to the given time zone
' or to local time.
Imports System

Public Module Data_Compilacao
    Public Function GetLinkerTime(ByVal assembly As System.Reflection.Assembly, Optional ByVal target As TimeZoneInfo = Nothing) As DateTime
        Dim filePath As String = assembly.Location
        Dim buffer As Byte() = New Byte(2047) {}

        Using fileStream = New IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read)
            fileStream.Read(buffer, 0, 2048)
        End Using

        ' Offset 60 points to the PE signature, and its four bytes plus two two-byte COFF fields
        ' put TimeDateStamp eight bytes on.
        Dim peHeaderOffset As Integer = System.BitConverter.ToInt32(buffer, 60)
        Dim secondsSince1970 As Integer = System.BitConverter.ToInt32(buffer, peHeaderOffset + 8)
        Dim epoch As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        Dim linkTimeUtc As DateTime = epoch.AddSeconds(secondsSince1970)
        Dim tz As TimeZoneInfo = If(target, TimeZoneInfo.Local)

        Return TimeZoneInfo.ConvertTimeFromUtc(linkTimeUtc, tz)
    End Function

End Module
