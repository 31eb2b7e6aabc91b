Partial Module ProjectionTools

    ''' <summary>
    ''' Messages to op4.exe besides WM_CLOSE and the retargets 1029, 1030, 1031 and 1036.
    ''' </summary>
    Public Enum MESSAGE_CODES
        SET_ERROR = 1037
    End Enum

    ''' <summary>
    ''' Acts only while projecting, or while ending. removingOldOP means testAnotherOP has already
    ''' told the old engine to close; after anotherPresenterProjected the other presenter's notice
    ''' takes the place of ours.
    ''' </summary>
    Public Sub stopProjection()
        addLog("Stopping projection: projecting = " & projecting & ", endIt = " & endIt)
        If Not projecting And Not endIt Then Exit Sub
        If Not removingOldOP Then closeOP()
        myProjectingContourForm.hideNow()
        ' Turning the pen off also clears and hides the drawing.
        If drawingMode Then myProjectingContourForm.penButton_clicked()
        showPenButton(False)
        If anotherPresenterProjected Then
            anotherPresenterProjected = False
            If Preferences.useInternalProjector Then
                FlashModule.sendNotification(ProjectorNotification.ANOTHER_PRESENTER)
            Else
                setNotification(True, "Another presenter is projecting.", NT_NOTIFYING)
            End If
        ElseIf Preferences.useInternalProjector Then
            FlashModule.sendNotification(ProjectorNotification.CLEAR)
        Else
            setNotification(False)
        End If
        form1.stopProjectionButton.Visible = False
        resetAfterProjectionStopped()
    End Sub

End Module
