''' <summary>XMLシリアライズ・デシリアライズを行う汎用クラス</summary>
Public NotInheritable Class XmlFileStore
    ''' <summary>XMLシリアライズサービス</summary>
    Private xmlSerializer As System.Xml.Serialization.XmlSerializer
    ''' <summary>XMLファイル名</summary>
    Private xmlfile As String

    ''' <summary>コンストラクタ</summary>
    ''' <paramref name="type">シリアライズする型</paramref>
    ''' <paramref name="xml">XMLファイル名</paramref>
    Public Sub New(ByVal type As Type, ByVal xml As String)
        ' The serializer is built once for the given type, and Load deserializes to that same
        ' type.
        Me.xmlSerializer = New System.Xml.Serialization.XmlSerializer(type)
        Me.xmlfile = xml
    End Sub

    ''' <summary>オブジェクトをシリアライズする</summary>
    ''' <param name="obj">オブジェクト</param>
    ''' <returns>処理結果</returns>
    Public Function Save(ByVal obj As System.Object) As Boolean
        Dim fs As System.IO.FileStream = Nothing
        Try
            ' The object is serialized in memory first, so if Serialize throws, False is returned
            ' and an existing file keeps its earlier content.
            Dim buffer As New System.IO.MemoryStream
            Me.xmlSerializer.Serialize(buffer, obj)
            ' FileMode.Create creates or truncates the file only after serialization has
            ' succeeded.
            fs = New System.IO.FileStream(Me.xmlfile, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            buffer.WriteTo(fs)
        Catch
            Return False
        Finally
            ' Finally closes the file on success and on failure, including after the Return False
            ' in the Catch.
            If fs IsNot Nothing Then
                fs.Close()
                fs.Dispose()
            End If
        End Try

        Return True
    End Function

    ''' <summary>ファイルをデシリアライズする</summary>
    ''' <returns>オブジェクト(失敗時はnull)</returns>
    Public Function Load() As Object
        Dim obj As Object
        ' A missing file and a file that fails to deserialize both give Nothing, so the result
        ' alone does not tell them apart.
        If System.IO.File.Exists(Me.xmlfile) Then
            Dim fs As System.IO.FileStream = Nothing
            Try
                fs = New System.IO.FileStream(Me.xmlfile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                obj = Me.xmlSerializer.Deserialize(fs)
            Catch
                obj = Nothing
            Finally
                If fs IsNot Nothing Then
                    fs.Close()
                    fs.Dispose()
                End If
            End Try
        Else
            obj = Nothing
        End If
        Return obj
    End Function
End Class
