Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The program's images (My.Resources), read from My/Resources.resx.</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("RalraLio.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Approval_48px() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Approval_48px", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Final() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Final", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Pause() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Pause", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Play() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Play", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property _Stop() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_Stop", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pago_amex() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pago_amex", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pago_comprobante() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pago_comprobante", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pago_diners() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pago_diners", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pago_efectivo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pago_efectivo", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pago_generico() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pago_generico", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pago_master_credito() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pago_master_credito", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pago_master_debito() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pago_master_debito", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pago_qr() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pago_qr", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pago_transferencia() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pago_transferencia", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pago_visa_credito() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pago_visa_credito", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pago_visa_debito() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pago_visa_debito", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pos_autorizar() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pos_autorizar", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pos_comenta() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pos_comenta", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pos_descuento() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pos_descuento", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pos_gift() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pos_gift", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pos_paymentF() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pos_paymentF", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pos_printercb() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pos_printercb", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pos_quitar() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pos_quitar", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
