Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("IxviZo.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property deleteIcon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("deleteIcon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ChangeIPIcon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ChangeIPIcon"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
