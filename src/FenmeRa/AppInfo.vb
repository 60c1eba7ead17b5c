''' <summary>
''' 製品情報。RunMode はビルド時に選ばれるエディション（既定は ALL）。
''' </summary>
Public NotInheritable Class AppInfo

#If YUBIN Then
    ''' <summary>
    ''' The constants are checked in order, so YUBIN wins when both are defined, and with neither
    ''' the mode is "ALL".
    ''' </summary>
    Private Shared m_RunMode As String = "YUBIN"
#ElseIf PRIVIVAN2005 Then
    Private Shared m_RunMode As String = "PRIVIVAN2005"
#Else
    Private Shared m_RunMode As String = "ALL"
#End If

    ''' <summary>動作モード（ALL, PRIVIVAN2005, YUBIN）</summary>
    Public Shared ReadOnly Property RunMode() As String
        Get
            Return m_RunMode
        End Get
    End Property

    ''' <summary>郵便番号データベースのバージョン</summary>
    Public Shared ReadOnly Property DatabaseVersion() As String
        Get
            Return "1.0"
        End Get
    End Property

    ''' <summary>著作権表示</summary>
    Public Shared ReadOnly Property CopyRight() As String
        Get
            Return "Copyright (C) サンプル開発"
        End Get
    End Property

    ''' <summary>製品名</summary>
    Public Shared ReadOnly Property ProductTitle() As String
        Get
            ' The fixed suffix is appended to Application.ProductName, which comes from the
            ' assembly's product attribute.
            Return Application.ProductName & " 郵便番号検索システム"
        End Get
    End Property

End Class
