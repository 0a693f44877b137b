Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    '''<summary>
    '''  The program's pictures; a picture missing from Resources.resx reads as Nothing.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("SistemaTickets.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property enviar1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("enviar1", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property regresar() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("regresar", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Sincronizar() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Sincronizar", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property salir() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("salir", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Imagen1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Imagen1", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property explorar() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("explorar", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
