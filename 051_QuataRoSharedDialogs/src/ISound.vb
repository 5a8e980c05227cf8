''' <summary>
''' Playable sound contract; VDialogSound implements it with Windows scheme sounds.
''' </summary>
Public Interface ISound
    Sub Play()
End Interface
