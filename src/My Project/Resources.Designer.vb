Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("JK_Import_JPK_MAG.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property CheckBox_Checked_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CheckBox_Checked_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CheckBox_UnChecked_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CheckBox_UnChecked_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
