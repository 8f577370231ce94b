Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO.Compression
Imports System.Net.Security
Imports RaldaZa
Imports RaldaZa.NetExtension

Class CutomMgr
    Inherits IOExtension.CustomFileManager

    Public Property IsZipFile As Boolean

    Private mVersion As New System.Version(5, 4, 0, 0)

    Public Sub New()
        MyBase.New(False) '不支持只读模式
        AddHandler OperateError, AddressOf OperateErrorM
    End Sub

    Sub OperateErrorM(sender As Object, e As EventArgEx.ExceptionEventArgs)
        MsgBox(e.Message & e.StackTrace)
    End Sub

    Public Property FileHeader As IOExtension.CustomFileHeader
    Protected Overrides Function GetFileHeader(fileBuffers() As Byte, ByRef headerEndPosition As Integer) As IOExtension.CustomFileHeader
        ' The header is cached here so that FileManager.GetFileHeader can return it after the file
        ' has been opened. It stays Nothing until the base has parsed a header.
        FileHeader = MyBase.GetFileHeader(fileBuffers, headerEndPosition)
        Return FileHeader
    End Function
    Public Overrides Function Open(fileStream As IO.Stream) As FileOperateResult
        Dim err = FileOperateResult.succeed

        ' A zip stream is not handed to the base Open, so nothing is loaded from it here.
        ' IsZipFile is never set back to False, so once it is True it stays True for this
        ' instance.
        If IOExtension.FileOperate.IsZipFile(fileStream) Then
            IsZipFile = True
            '新格式
            Return err
        End If

        err = MyBase.Open(fileStream)
        Return err
    End Function
    ''' <summary>
    ''' No extra subfiles are added, so only the registered custom files take part.
    ''' </summary>
    Protected Overrides Function GetSubfilesStream() As Dictionary(Of String, IO.Stream)
        '这里可以添加自定义的子文件,或者添加独立于自定义文件之外的流，但它们的添加顺序必须与读取的时候的数量和顺
        Dim ret As New Dictionary(Of String, IO.Stream)
        Return ret
    End Function
    ''' <summary>
    ''' Every file type string is accepted.
    ''' </summary>
    Protected Overrides Function IsFileTypeValid(fileType As String) As Boolean
        '可添加文件类型检测
        Return True
    End Function

    Public Overrides ReadOnly Property FileType As String
        Get
            Return ".cdb"
        End Get
    End Property

    Public Overrides ReadOnly Property Version As System.Version
        Get
            Return mVersion
        End Get
    End Property

    '采用新的封装数据方式
    Protected Overrides Function DecompressStream(compressedFile As IO.Stream) As Dictionary(Of String, IO.Stream)
        Dim ret As New Dictionary(Of String, IO.Stream)
        ' The stream is rewound so the archive reads from the start, wherever earlier reads left
        ' the position.
        compressedFile.Position = 0
        ' leaveOpen is True, so compressedFile stays open when the archive is released. Read mode,
        ' because releasing an archive opened for update writes it back into compressedFile.
        Using Archive As New ZipArchive(compressedFile, ZipArchiveMode.Read, True)
        For Each itemArchive As ZipArchiveEntry In Archive.Entries
            Dim Key As String = itemArchive.FullName
            ' An entry name such as "project\db.xml" becomes "db.xml", which matches the
            ' "project\" prefix that GetCompressedStream adds.
            If Key.StartsWith("project\") Then
                Key = Key.Replace("project\", "")
            End If

            Dim MemoryStream = New IO.MemoryStream
            Using FileStream = itemArchive.Open()
                FileStream.CopyTo(MemoryStream)
            End Using

            MemoryStream.Position = 0
            ' Each entry reaches the base through AddCustomFile, so the dictionary returned below
            ' stays empty.
            AddCustomFile(Key, MemoryStream, True)
        Next
        End Using

        Return ret
    End Function
    Protected Overrides Function GetCompressedStream() As IO.Stream
        Dim customFiles = GetCustomFileItem()
        Dim totalStream As New IO.MemoryStream
        ' leaveOpen is True so totalStream survives the disposal of the archive. The archive
        ' contents are written into totalStream when the Using block ends, which is why the rewind
        ' comes after it.
        Using Archive As New ZipArchive(totalStream, ZipArchiveMode.Update, True)
            For Each itemFile In customFiles
                Dim Key As String = "project\" & itemFile.Key
                Dim FileStream = Archive.CreateEntry(Key).Open()

                ' Each item is rewound because it may already have been read to its end.
                itemFile.Value.Position = 0
                itemFile.Value.CopyTo(FileStream)
            Next
        End Using
        totalStream.Position = 0
        Return totalStream
    End Function

End Class
