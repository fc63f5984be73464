' Lays out a StatusUpdaterForm before it is shown, using the StatusUpdaterInfo passed to the
' constructor. InitializeStatusUpdater fills both labels with defaults and removes the cancel
' button when it isn't needed. It then places controls by updater type: the percentage and
' marquee-only types get a marquee bar, and the normal-with-percentage type drops the bar and
' hands off to ArrangeCollectingControls.
Imports EVRENOManager60
Imports EVRENOManager60.Support
Imports System.Windows.Forms
Imports System.Drawing
Imports EvrenoReporting

Namespace Global.StatusDialogs
Friend Class StatusDialogLayout
    Private objStatusUpdaterInfo As EVRENOManager60.Support.StatusUpdaterInfo

    Sub New(ByVal StatusUpdaterInfo As EVRENOManager60.Support.StatusUpdaterInfo)
        objStatusUpdaterInfo = StatusUpdaterInfo
    End Sub

    Public Sub InitializeStatusUpdater(ByRef frmUpdater As StatusUpdaterForm)
        With frmUpdater
            .StartPosition = FormStartPosition.CenterParent
            .FormBorderStyle = FormBorderStyle.FixedDialog
            ' IIf falls back to fixed text when the info's description is Nothing or empty; the
            ' same applies to the current-progress label below.
            ._lblDescription.Text = IIf(String.IsNullOrEmpty(objStatusUpdaterInfo.DefaultOverAllDescription), "Initializing ...", objStatusUpdaterInfo.DefaultOverAllDescription)
            ._lblCurrentProgress.Text = IIf(String.IsNullOrEmpty(objStatusUpdaterInfo.DefaultCurrentDescription), "Please wait ...", objStatusUpdaterInfo.DefaultCurrentDescription)

            If Not objStatusUpdaterInfo.IsCancelButtonNeeded Then

                ' Without a cancel button the dialog shrinks to 103 pixels high; for the
                ' normal-with-percentage type, ArrangeCollectingControls later resets the height
                ' to 155.
                .Size = New Size(336, 103)
                .cmdCancel.Dispose()
            End If

            Select Case objStatusUpdaterInfo.StatusUpdaterType
                Case Common.StatusUpdaterTypeEnum.ShowProgressBarWithPercentage, Common.StatusUpdaterTypeEnum.ShowMarqueeOnly
                    With ._lblCurrentProgress
                        .Location = New Point(8, 42)
                        .Size = New Size(315, 20)
                    End With

                    ._lblDescription.Size = New Size(315, 26)
                    ._pgBar.Location = New Point(6, 68)
                    ._pgBar.Size = New Point(317, 23)
                    ' Both types in this case get the marquee style, so the bar animates
                    ' continuously and its Value is not drawn.
                    ._pgBar.Style = Windows.Forms.ProgressBarStyle.Marquee
                Case Common.StatusUpdaterTypeEnum.ShowNormalWithPercantage
                    ._pgBar.Dispose()

                    .Text = "Collecting data..."

                    ArrangeCollectingControls(frmUpdater, ._lblDescription, ._lblCurrentProgress, .cmdCancel)

            End Select

        End With

    End Sub

    Friend Sub ArrangeCollectingControls(ByRef frmStatusUpdater As StatusUpdaterForm, ByRef lblOverAllDescription As Label,
          ByRef lblCurrentDescription As Label, ByRef btnCancel As Button)

        With frmStatusUpdater
            ' A fixed 336 by 155 size leaves room for the cancel button at y 95, below the
            ' current-progress label at y 62.
            .Size = New Point(336, 155)
        End With

        lblOverAllDescription.Location = New Point(8, 4)

        With lblCurrentDescription
            .Location = New Point(8, 62)

        End With

        lblOverAllDescription.Size = New Size(315, 30)

        btnCancel.Location = New Point(109, 95)

    End Sub

End Class
End Namespace
