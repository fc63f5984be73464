Namespace MelteRio.Schema

''' <summary>
''' The item count that the progress updates pass: ShowMarquee (0) keeps the bar a marquee and
''' moves no step.
''' </summary>
Friend NotInheritable Class frmProgress
    Friend Enum ProgressBarState
        ShowMarquee = 0
    End Enum
End Class

''' <summary>
''' The event type written as the number of an informational log entry.
''' </summary>
Friend Enum eEventType
    adEventInformation = 4
End Enum

End Namespace
