''' <summary>
''' Tuning > Long Term Factors, opened from its menu and used through its own buttons, offline.
''' </summary>
Public Class LongTermFactorsTests

    Private Shared ReadOnly Property Forms As Global.quateTra.My.MyProject.MyForms
        Get
            Return Global.quateTra.My.MyProject.Forms
        End Get
    End Property

    <Fact>
    Public Sub ApplyWhoseFactorResetFailsLeavesTheFuelTableAsItWas()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim savedCal = arrayData.fuel.cal.Clone(), savedRaw = arrayData.fuel.raw.Clone()
                         Dim savedFactor = arrayData.lambdaCorrectionArray(3, 4)
                         arrayData.fuel.cal(3, 4) = 4.0F
                         ' A factor of 50 is +10 %. Offline the fuel write is kept but the factor
                         ' reset fails, so the factor stays for the next apply.
                         arrayData.lambdaCorrectionArray(3, 4) = 50
                         f.MenuLambdaArray.PerformClick()
                         UiThread.Answer = "Yes"
                         Dim after As Single
                         Try
                             Forms.frmLambdaArray.ApplyButton.PerformClick()
                             after = arrayData.fuel.cal(3, 4)
                         Finally
                             UiThread.Answer = "No"
                             arrayData.lambdaCorrectionArray(3, 4) = savedFactor
                             arrayData.fuel.cal = savedCal
                             arrayData.fuel.raw = savedRaw
                             Forms.frmLambdaArray.Close()
                         End Try
                         Assert.Equal(4.0F, after)
                     End Sub)
    End Sub
End Class
