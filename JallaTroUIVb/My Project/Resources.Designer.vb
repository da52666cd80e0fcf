'My.Resources of the library: the menu and editor images (one blank placeholder image).
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("JallaTroUIVb.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Copy() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Copy"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Clipboard_Copy() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Clipboard_Copy"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property excel_icon1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("excel_icon1"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FilterGreen() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FilterGreen"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FilterExcludeValue() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FilterExcludeValue"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property axFilterDeleteRed() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("axFilterDeleteRed"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FilterRemove() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FilterRemove"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property axOutlookGroup() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("axOutlookGroup"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property axOutlookGroupCancel2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("axOutlookGroupCancel2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ExpandAll() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ExpandAll"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CollapseAll() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CollapseAll"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ConditionalFormat() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ConditionalFormat"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Save"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LoadView() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LoadView"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Formulas() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Formulas"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property eb_dashboardNew() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("eb_dashboardNew"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property axExcelToEmail() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("axExcelToEmail"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property eb_dashboard5() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("eb_dashboard5"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
