Namespace My.Resources

    ''' <summary>
    ''' The library's resources (written by hand in the generated style): the nine result sounds
    ''' played after a download (enSoundVariant Success1..Attention3), embedded as
    ''' Resources\sound_*.wav.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private Function getSound(strName As String) As System.IO.Stream
            Return GetType(Resources).Assembly.GetManifestResourceStream("GarroVik." & strName & ".wav")
        End Function

        Friend ReadOnly Property sound_success1() As System.IO.Stream
            Get
                Return getSound("sound_success1")
            End Get
        End Property

        Friend ReadOnly Property sound_success2() As System.IO.Stream
            Get
                Return getSound("sound_success2")
            End Get
        End Property

        Friend ReadOnly Property sound_success3() As System.IO.Stream
            Get
                Return getSound("sound_success3")
            End Get
        End Property

        Friend ReadOnly Property sound_error1() As System.IO.Stream
            Get
                Return getSound("sound_error1")
            End Get
        End Property

        Friend ReadOnly Property sound_error2() As System.IO.Stream
            Get
                Return getSound("sound_error2")
            End Get
        End Property

        Friend ReadOnly Property sound_error3() As System.IO.Stream
            Get
                Return getSound("sound_error3")
            End Get
        End Property

        Friend ReadOnly Property sound_attention1() As System.IO.Stream
            Get
                Return getSound("sound_attention1")
            End Get
        End Property

        Friend ReadOnly Property sound_attention2() As System.IO.Stream
            Get
                Return getSound("sound_attention2")
            End Get
        End Property

        Friend ReadOnly Property sound_attention3() As System.IO.Stream
            Get
                Return getSound("sound_attention3")
            End Get
        End Property

    End Module

End Namespace
