Imports GTA

Partial Public Class SomeNativeCalls

    Partial Public Class TWeaponsCfg
        ''' <summary>
        ''' One weapon entry read from weaponinfo.xml. bOk tells if the model is known to the game.
        ''' </summary>
        Public Sub New(ByVal modelName As String, ByVal timeBetweenShots As Double, ByVal animGroup As String)
            sModel = modelName
            mModel = New Model(modelName)
            timeShots = timeBetweenShots
            animSet = animGroup
            bOk = mModel.isValid
            If bOk Then gunDimension = mModel.GetDimensions()
        End Sub
    End Class

End Class
