Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("UMA_Plugin.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property err_cant_connect_outlook_store() As String
            Get
                Return ResourceManager.GetString("err_cant_connect_outlook_store", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_cant_connect_uma_offline_or_older_version() As String
            Get
                Return ResourceManager.GetString("err_cant_connect_uma_offline_or_older_version", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_cant_read_email_from_outlook() As String
            Get
                Return ResourceManager.GetString("err_cant_read_email_from_outlook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_database_first_time_indexing() As String
            Get
                Return ResourceManager.GetString("err_database_first_time_indexing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_email_upload_failed() As String
            Get
                Return ResourceManager.GetString("err_email_upload_failed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_email_upload_failed_license_error() As String
            Get
                Return ResourceManager.GetString("err_email_upload_failed_license_error", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_error() As String
            Get
                Return ResourceManager.GetString("err_error", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_failed_read_email() As String
            Get
                Return ResourceManager.GetString("err_failed_read_email", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_general_error() As String
            Get
                Return ResourceManager.GetString("err_general_error", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_imap_conn_lost() As String
            Get
                Return ResourceManager.GetString("err_imap_conn_lost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_plugin_deactivated() As String
            Get
                Return ResourceManager.GetString("err_plugin_deactivated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_uma_server_not_connected() As String
            Get
                Return ResourceManager.GetString("err_uma_server_not_connected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_uma_user_inbox() As String
            Get
                Return ResourceManager.GetString("err_uma_user_inbox", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_unknown_error() As String
            Get
                Return ResourceManager.GetString("err_unknown_error", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property err_wrong_credentials() As String
            Get
                Return ResourceManager.GetString("err_wrong_credentials", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property error_occured() As String
            Get
                Return ResourceManager.GetString("error_occured", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property import_finished() As String
            Get
                Return ResourceManager.GetString("import_finished", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property import_finished_errors() As String
            Get
                Return ResourceManager.GetString("import_finished_errors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property import_folder() As String
            Get
                Return ResourceManager.GetString("import_folder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property sender() As String
            Get
                Return ResourceManager.GetString("sender", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property subject() As String
            Get
                Return ResourceManager.GetString("subject", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
