Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing
Module Module1

    Dim strFileToConvert As String  'holds our file name
    Dim usage As String = "Usage: tconvert.exe somefile.tif" & vbCrLf & "(www.sample.example)"
    Dim filetypes As String = "*.tif"
    ''' <summary>
    ''' Command() returns all the argument text as one string, so "-all" must stand alone and spaces
    ''' become part of the file name.
    ''' </summary>
    Dim arg As String = Command()  'gets our argument from the command line.

    Sub Main()
        'no command line arguments specified
        If arg = "" Then
            Console.WriteLine(usage)
            End
        End If
        'this version has an -all switch
        'when it is given we convert all tif files in the
        'current directory
        If arg = "-all" Then
            ConvertAll()
            End
        End If

        Try
            'the filename was given at the command line
            'use it to build an image
            strFileToConvert = arg
            Dim img As New Bitmap(strFileToConvert)
            ' The output name keeps the source extension, so "scan.tif" becomes "scan.tif.gif" in
            ' the same folder.
            img.Save(strFileToConvert & ".gif", Imaging.ImageFormat.Gif)
            Console.Write("Sucessfully Converted to " & strFileToConvert & ".gif")
        Catch ex As Exception

            Console.WriteLine(">>> " & ex.Message)
            Console.WriteLine(usage)
        End Try

    End Sub

    Public Sub ConvertAll()
        'convert everything
        Dim di As New DirectoryInfo(Environment.CurrentDirectory)
        Dim filelist() As FileInfo = di.GetFiles(filetypes)
        Dim myfile As FileInfo
        Console.WriteLine("Converting all tif files in the current directory." & vbCrLf)
        For Each myfile In filelist
            ' Each file has its own Try, so one failure prints a message and the loop moves to the
            ' next file.
            Try

                'the filename comes from the directory listing
                'use it to build an image
                strFileToConvert = myfile.Name
                ' The bare name resolves against the current directory, which is the directory
                ' listed above.
                Using img As New Bitmap(strFileToConvert)
                    img.Save(strFileToConvert & ".gif", Imaging.ImageFormat.Gif)
                End Using
                Console.Write("Sucessfully Converted to " & strFileToConvert & ".gif" & vbCrLf)
            Catch ex As Exception

                Console.WriteLine(">>> " & ex.Message)
                Console.WriteLine(usage)
            End Try
        Next
    End Sub

End Module
