Namespace My.Resources

    ''' <summary>
    ''' The images of the windows: the PNG files under Resources\, embedded as
    ''' "ServiceNFSe.Resources.<name>.png". Each read gives a new Bitmap.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private Function ObterImagem(ByVal nome As String) As Global.System.Drawing.Bitmap
            Dim fluxo As Global.System.IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("ServiceNFSe.Resources." & nome & ".png")
            Return New Global.System.Drawing.Bitmap(fluxo)
        End Function

        Friend ReadOnly Property Icon_Add() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_Add")
            End Get
        End Property

        Friend ReadOnly Property Icon_Bin() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_Bin")
            End Get
        End Property

        Friend ReadOnly Property Icon_Cancel() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_Cancel")
            End Get
        End Property

        Friend ReadOnly Property Icon_Check() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_Check")
            End Get
        End Property

        Friend ReadOnly Property Icon_Edit() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_Edit")
            End Get
        End Property

        Friend ReadOnly Property Icon_Folder() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_Folder")
            End Get
        End Property

        Friend ReadOnly Property Icon_Mail() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_Mail")
            End Get
        End Property

        Friend ReadOnly Property Icon_Ok() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_Ok")
            End Get
        End Property

        Friend ReadOnly Property Icon_Save() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_Save")
            End Get
        End Property

        Friend ReadOnly Property Icon_Search() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_Search")
            End Get
        End Property

        Friend ReadOnly Property Icon_Sync() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_Sync")
            End Get
        End Property

        Friend ReadOnly Property Icon_Uncheck() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_Uncheck")
            End Get
        End Property

        Friend ReadOnly Property Icon_Warning() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_Warning")
            End Get
        End Property

        Friend ReadOnly Property Icon_send4() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_send4")
            End Get
        End Property

        Friend ReadOnly Property Icon_transaction() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("Icon_transaction")
            End Get
        End Property

        Friend ReadOnly Property _4035_16x16() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("_4035_16x16")
            End Get
        End Property

        Friend ReadOnly Property circle_green_16x16() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("circle_green_16x16")
            End Get
        End Property

        Friend ReadOnly Property delete1() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("delete1")
            End Get
        End Property

        Friend ReadOnly Property delete11() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("delete11")
            End Get
        End Property

        Friend ReadOnly Property document_forward_16x16() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("document_forward_16x16")
            End Get
        End Property

        Friend ReadOnly Property document_remove_16x16() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("document_remove_16x16")
            End Get
        End Property

        Friend ReadOnly Property exclamation_red_16x16() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("exclamation_red_16x16")
            End Get
        End Property

        Friend ReadOnly Property exclamation_yellow_16x16() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("exclamation_yellow_16x16")
            End Get
        End Property

        Friend ReadOnly Property information_blue_16x16() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("information_blue_16x16")
            End Get
        End Property

        Friend ReadOnly Property mail_16x16() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("mail_16x16")
            End Get
        End Property

        Friend ReadOnly Property mail_go_16x16() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("mail_go_16x16")
            End Get
        End Property

        Friend ReadOnly Property ok_green() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("ok_green")
            End Get
        End Property

        Friend ReadOnly Property remove_16x16() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("remove_16x16")
            End Get
        End Property

        Friend ReadOnly Property sql1() As Global.System.Drawing.Bitmap
            Get
                Return ObterImagem("sql1")
            End Get
        End Property
    End Module
End Namespace
