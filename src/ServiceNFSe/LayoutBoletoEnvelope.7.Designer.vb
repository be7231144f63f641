Partial Class LayoutBoletoEnvelope
    Inherits DevExpress.XtraReports.UI.XtraReport

End Class
