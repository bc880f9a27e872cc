' Actions of the example: the audible result signal of a download (CommBase's result sounds).
Imports GarroVik.CommHigh

Public Module SoundActions

    ''' <summary>sound [volume]: the result sounds as a program sets them (success: Success1 on any
    ''' device, failure: Error2 on LOGICdrive/BabyLIN ports only), the volume (default 50 %), then
    ''' the sound of a successful and of a failed download on this port, and each sound variant.</summary>
    Public Sub SoundAction()
        clsCommunicationBaseHandler.SoundSelectionDownloadSuccess = enSoundSelection.ANY_DEVICE
        clsCommunicationBaseHandler.SoundVariantDownloadSuccess = enSoundVariant.Success1
        clsCommunicationBaseHandler.SoundSelectionDownloadFail = enSoundSelection.LOGICDRIVE
        clsCommunicationBaseHandler.SoundVariantDownloadFail = enSoundVariant.Error2
        CommBase.SetSoundVolume(If(ActionArgs.Length > 0, CUShort(ActionArgs(0)), CUShort(50)))
        Console.WriteLine("download OK on " & Port)
        Cmd.CommHandler.PlaySound(GarroVik.enCommunicationErrors.OK)
        Console.WriteLine("download failed on " & Port)
        Cmd.CommHandler.PlaySound(GarroVik.enCommunicationErrors.DownloadSuccess_Error)
        For Each oVariant As enSoundVariant In {enSoundVariant.Success1, enSoundVariant.Error1, enSoundVariant.Attention3}
            Console.WriteLine("variant " & oVariant.ToString())
            Cmd.CommHandler.PlaySound(oVariant, 100)
        Next
        Threading.Thread.Sleep(500)
    End Sub

End Module
