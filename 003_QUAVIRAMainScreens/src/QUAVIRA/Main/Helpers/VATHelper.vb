' Works out the VAT-exclusive, VAT-inclusive and VAT amounts from a rate and one known amount, and
' returns all three in a read-only VATAmounts. The VAT is rounded first, and the other amount is
' then derived by adding or subtracting it.
Imports QUAVIRA.Main.Screens
Namespace Global.QUAVIRA.Main.Helpers
Public Structure VATAmounts
    Public ReadOnly Property ExcVAT() As Decimal?
    Public ReadOnly Property IncVAT() As Decimal?
    Public ReadOnly Property VAT() As Decimal?

    Friend Sub New(ByVal excVAT As Decimal?, ByVal incVAT As Decimal?, ByVal vat As Decimal?)

        _ExcVAT = excVAT
        _IncVAT = incVAT
        _VAT = vat
    End Sub
End Structure

Public Module VATHelper

    Public Function CalcVAT(ByVal vatRate As Decimal?, Optional ByVal excVAT As Decimal? = Nothing, Optional ByVal incVAT As Decimal? = Nothing, Optional ByVal precision As Integer = 2) As VATAmounts

        ' When amount is provided, will assume it is inc VAT amount and return the ex VAT amount and the VAT included in this inc VAT amount
        Dim vat As Decimal? = Nothing
        ' With no rate, both amounts come back as given and VAT stays Nothing.
        If vatRate IsNot Nothing Then
            ' An exclusive amount wins when both are passed, and the passed inclusive value is
            ' overwritten.
            If excVAT IsNot Nothing Then
                vat = SQLRound(excVAT * vatRate, precision)
                incVAT = excVAT + vat
            Else
                If incVAT IsNot Nothing Then
                    ' For example, 120 at rate 0.2 gives 120 × (1/1.2) × 0.2 = 20, so the
                    ' exclusive amount becomes 100.
                    vat = SQLRound(incVAT * (1 / (1 + vatRate)) * vatRate, precision)
                    excVAT = incVAT - vat
                End If
            End If
        End If

        Return New VATAmounts(excVAT, incVAT, vat)
    End Function

    Private Function SQLRound(ByVal value As Decimal, ByVal precision As Integer) As Decimal

        ' Halves round away from zero, so 2.345 becomes 2.35 rather than banker's 2.34.
        Return Math.Round(value, precision, MidpointRounding.AwayFromZero)
    End Function
End Module
End Namespace
