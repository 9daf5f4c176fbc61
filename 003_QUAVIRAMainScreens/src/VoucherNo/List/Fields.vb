' Adds settable tab strip and tab properties to the partial Fields class.
Imports CloudStreet.WinForms.Layout.Tabs

Namespace VoucherNo.List
    Partial Public Class Fields

        Public Property Tabs As TabStrip

        Public Property GridTab As Tab

    End Class

End Namespace
