Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Namespace ZipFileExample
''' <summary>
''' Extracts an update package into the install folder but leaves some libraries that already exist
''' there untouched.
''' </summary>
Class Zip
    ''' <summary>
    ''' Descompacta um arquivo .zip para um pasta especificada.
    ''' </summary>
    ''' <param name="source">Nome do arquivo .zip.</param>
    ''' <param name="destination">Pasta de destino para a extração dos arquivos.</param>
    ''' <returns>Quantidade de arquivos extraídos.</returns>
    Public Shared Function ExtractAll(ByVal source As String, ByVal destination As String) As Integer
        Dim theEntry As ZipEntry = Nothing
        Dim inZip As ZipInputStream = Nothing
        Dim directoryName As String = Nothing
        Dim fileName As String = Nothing

        Dim totFiles As Integer = 0
        Dim destinationFolder As String = Nothing
        Try
            inZip = New ZipInputStream(File.OpenRead(source))

            If Not Directory.Exists(destination) Then
                Directory.CreateDirectory(destination)
            End If

            ' Entries are read in stream order. Each file's bytes must be consumed from inZip
            ' before the next GetNextEntry. Bytes of a skipped entry are passed over by that call.
            While InlineAssignHelper(theEntry, inZip.GetNextEntry) IsNot Nothing
                'Primeiro valida se o Npgsql.dll já existe na pasta (opcional)
                'Se existir, vanos ignorar a atualização desse arquivo
                If Not VerificarExistenciaNpgsql(theEntry, Variaveis.Diretorio_nMivorio) Then
                    If Not VerificarExistenciaDll(theEntry, Variaveis.Diretorio_nMivorio) Then
                        ' Checked before any folder or file is created. The exception ends the
                        ' whole extraction, and files written by earlier entries stay in place.
                        If Not EntradaDentroDoDestino(destination, theEntry.Name) Then
                            Throw New IOException("Entrada com caminho fora da pasta de destino: " & theEntry.Name)
                        End If
                        directoryName = Path.GetDirectoryName(theEntry.Name)
                        fileName = Path.GetFileName(theEntry.Name)
                        destinationFolder = destination & Path.DirectorySeparatorChar & directoryName

                        ' A folder entry such as "Docs/" has an empty file name. For it only the
                        ' folder is created, and nothing is counted.
                        If directoryName.Length > 0 Then
                            If Not Directory.Exists(destinationFolder) Then
                                Directory.CreateDirectory(destinationFolder)
                            End If
                        End If

                        If fileName <> String.Empty Then
                            Dim destinationFile As String = destination & Path.DirectorySeparatorChar & theEntry.Name
                            ' The retry reads on from the current stream position, so it is made
                            ' only when the first attempt failed before reading, when deleting or
                            ' opening the target failed. A failure after reading began
                            ' (InvalidDataException) ends the extraction. The retry name keeps the
                            ' entry's own extension, "X.dll" becoming "X_Novo.dll". If the retry
                            ' also fails, the exception ends the extraction.
                            Try
                                DecompressAndWriteFile(destinationFile, inZip)
                            Catch ex As Exception When Not TypeOf ex Is InvalidDataException
                                ' Arquivo está em uso, salva com sufixo alternativo
                                DecompressAndWriteFile(Path.Combine(Path.GetDirectoryName(destinationFile), Path.GetFileNameWithoutExtension(fileName) & "_Novo" & Path.GetExtension(fileName)), inZip)
                            End Try
                            ' Counts written files only. Folders and skipped libraries are not
                            ' included.
                            totFiles += 1
                        End If

                    End If
                End If
            End While

        Catch ex As Exception
            Throw
        Finally
            If inZip IsNot Nothing Then
                inZip.Close()
            End If
        End Try
        Return totFiles
    End Function


    Private Shared Function VerificarExistenciaNpgsql(ByVal theEntry As ZipEntry, ByVal destination As String) As Boolean
        ' Exact, case-sensitive match on the entry name, so only "Npgsql.dll" at the archive root
        ' is skipped.
        If theEntry.Name = "Npgsql.dll" AndAlso File.Exists(Path.Combine(destination, "Npgsql.dll")) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Shared Function VerificarExistenciaDll(ByVal entry As ZipEntry, ByVal pastaDestino As String) As Boolean
        Dim nomeArquivo As String = Path.GetFileName(entry.Name)

        If Not nomeArquivo.EndsWith(".dll", StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If

        ' Kept lowercase because the entry name is lowered before the lookup. Matching uses the
        ' file name alone, so a listed library in any archive subfolder is skipped when the
        ' install folder has a file of that name.
        Dim arquivosPermitidos As String() = {"ninject.dll", "ninject.extensions.factory.dll", "ninject.extensions.conventions.dll", "adodb.dll", "icsharpcode.sharpziplib.dll"}

        If arquivosPermitidos.Contains(nomeArquivo.ToLower()) AndAlso File.Exists(Path.Combine(pastaDestino, nomeArquivo)) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Shared Sub DecompressAndWriteFile(ByVal destination As String, ByVal source As ZipInputStream)
        Dim destinationFile As FileStream = Nothing
        Try
            ' FileMode.CreateNew below throws if the file exists, so the old file is deleted
            ' first. A locked file makes Delete throw, which sends the caller to its "_Novo"
            ' fallback.
            If File.Exists(destination) Then
                File.Delete(destination)
            End If
            destinationFile = New FileStream(destination, FileMode.CreateNew, FileAccess.Write, FileShare.None)

            Dim copy As Integer
            Dim data(2047) As Byte
            Do

                ' Read returns 0 at the end of the current entry, not at the end of the archive.
                copy = source.Read(data, 0, data.Length)

                If copy > 0 Then
                    destinationFile.Write(data, 0, copy)
                Else
                    Exit Do
                End If
            Loop
        Catch ex As Exception When destinationFile IsNot Nothing
            ' The target was opened, so part of the entry may already be read: no retry can
            ' write it whole.
            Throw New InvalidDataException(ex.Message, ex)
        Finally
            If destinationFile IsNot Nothing Then
                destinationFile.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the entry resolves inside destination. GetFullPath resolves "..". An
    ''' absolute entry name replaces the base in Path.Combine and so fails the test.
    ''' </summary>
    Private Shared Function EntradaDentroDoDestino(ByVal destination As String, ByVal entryName As String) As Boolean
        Dim baseFull As String = Path.GetFullPath(destination)
        ' The trailing separator matters. With destination "C:\App", the entry "..\AppX\a.dll"
        ' resolves to "C:\AppX\a.dll". That starts with "C:\App" but not with "C:\App\", so it is
        ' rejected.
        If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            baseFull &= Path.DirectorySeparatorChar
        End If
        Dim fullPath As String = Path.GetFullPath(Path.Combine(baseFull, entryName))
        Return fullPath.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Assigns and returns the value, so the While condition can fetch and test an entry in one
    ''' expression.
    ''' </summary>
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

End Class
End Namespace
