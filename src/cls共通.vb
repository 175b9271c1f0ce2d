Namespace cls共通

    ' Rounds mdecInData to mintInKETA decimals: mintInType 0 切り捨て, 1 四捨五入, 2 切り上げ, on the
    ' magnitude, so a negative amount rounds to the negative of the positive one.
    Public Class mcls4Out5in
        Public mdecInData As Decimal
        Public mintInType As Integer
        Public mintInKETA As Integer
        Public mdecOutData As Decimal

        Public Sub sub4Out5In()
            Dim decScale As Decimal = CDec(10 ^ mintInKETA)
            Dim decAbs As Decimal = Math.Abs(mdecInData) * decScale
            Select Case mintInType
                Case 1
                    decAbs = Math.Floor(decAbs + 0.5D)
                Case 2
                    decAbs = Math.Ceiling(decAbs)
                Case Else
                    decAbs = Math.Floor(decAbs)
            End Select
            mdecOutData = Math.Sign(mdecInData) * decAbs / decScale
        End Sub
    End Class

    ' Adds mintTAX percent to mdecTAXOutData: the tax is rounded by mintInType to mintInKeta decimals.
    Public Class mclsTAX
        Public mdecTAXOutData As Decimal
        Public mintTAX As Integer
        Public mintInType As Integer
        Public mintInKeta As Integer
        Public mdecTAXInData As Decimal

        Public Sub subTAXIN()
            Dim cls4Out5in As New mcls4Out5in With {.mdecInData = mdecTAXOutData * mintTAX / 100, .mintInType = mintInType, .mintInKETA = mintInKeta}
            cls4Out5in.sub4Out5In()
            mdecTAXInData = mdecTAXOutData + cls4Out5in.mdecOutData
        End Sub
    End Class

End Namespace
