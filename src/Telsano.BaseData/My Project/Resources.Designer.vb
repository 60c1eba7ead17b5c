Namespace My.Resources

    ''' <summary>
    ''' The project's own string resources (Resources.resx), read by name.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ERROR_MESSAGE() As String
            Get
                Return ResourceManager.GetString("ERROR_MESSAGE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_SELECT_DATABASE_ID() As String
            Get
                Return ResourceManager.GetString("SQL_SELECT_DATABASE_ID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_SELECT_DATABASE_ID_GATHER() As String
            Get
                Return ResourceManager.GetString("SQL_SELECT_DATABASE_ID_GATHER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_CREATE_BACKUP_DATABASE() As String
            Get
                Return ResourceManager.GetString("SQL_CREATE_BACKUP_DATABASE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_DELETE_BACKUP_DATABASE() As String
            Get
                Return ResourceManager.GetString("SQL_DELETE_BACKUP_DATABASE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_COMPACT_DATABASE() As String
            Get
                Return ResourceManager.GetString("SQL_COMPACT_DATABASE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_COMPACT_DATABASE_GATHER() As String
            Get
                Return ResourceManager.GetString("SQL_COMPACT_DATABASE_GATHER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BACKSLUSH() As String
            Get
                Return ResourceManager.GetString("BACKSLUSH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDBEXTENSION() As String
            Get
                Return ResourceManager.GetString("MDBEXTENSION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DATABASE_SAVE_COLUMN() As String
            Get
                Return ResourceManager.GetString("DATABASE_SAVE_COLUMN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_SCHIMA_CSV_FILE() As String
            Get
                Return ResourceManager.GetString("TABLE_SCHIMA_CSV_FILE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_NAME() As String
            Get
                Return ResourceManager.GetString("TABLE_NAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_SCHIMA_HEADER() As String
            Get
                Return ResourceManager.GetString("TABLE_SCHIMA_HEADER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property COLUMN_HEADER() As String
            Get
                Return ResourceManager.GetString("COLUMN_HEADER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_FIELD_BASE() As String
            Get
                Return ResourceManager.GetString("TABLE_FIELD_BASE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_FIELD_HEADER() As String
            Get
                Return ResourceManager.GetString("TABLE_FIELD_HEADER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DOUBLE_QUOTE() As String
            Get
                Return ResourceManager.GetString("DOUBLE_QUOTE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CSV_SEPARATE() As String
            Get
                Return ResourceManager.GetString("CSV_SEPARATE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_BOOLEAN() As String
            Get
                Return ResourceManager.GetString("TABLE_BOOLEAN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_BYTE() As String
            Get
                Return ResourceManager.GetString("TABLE_BYTE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_INTEGER() As String
            Get
                Return ResourceManager.GetString("TABLE_INTEGER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_LONG() As String
            Get
                Return ResourceManager.GetString("TABLE_LONG", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_CURRENCY() As String
            Get
                Return ResourceManager.GetString("TABLE_CURRENCY", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_DATE() As String
            Get
                Return ResourceManager.GetString("TABLE_DATE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_SINGLE() As String
            Get
                Return ResourceManager.GetString("TABLE_SINGLE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_DOUBLE() As String
            Get
                Return ResourceManager.GetString("TABLE_DOUBLE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_MEMO() As String
            Get
                Return ResourceManager.GetString("TABLE_MEMO", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_ATTR_FIXEDLENGTH() As String
            Get
                Return ResourceManager.GetString("TABLE_ATTR_FIXEDLENGTH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TABLE_TEXT() As String
            Get
                Return ResourceManager.GetString("TABLE_TEXT", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
