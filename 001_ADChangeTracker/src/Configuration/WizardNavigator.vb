' Defines the ordered pages of a settings wizard, builds each page on request and adds or removes
' the schedule page as the user moves on. Initialize seeds the page list with the welcome and
' delivery pages. CreateFormView turns a page id into a view, and every view gets the same
' settings object. Validate reacts only when the current page is dirty and is the welcome page. If
' schedule mode is on, it inserts the schedule page right after welcome; if not, it removes that
' page. It then clears the dirty flag and hands over to the base navigator.
Namespace Configuration
    Friend Class WizardNavigator : Inherits Pelvera.Windows.Application.UI.NavigatorBase
        Private Const WelcomeViewId As String = "Welcome"
        Private Const DeliverySelecteId As String = "DeliverySel"
        Private Const ScheduleSelecteId As String = "ScheduleSel"

        ''' <summary>
        ''' Every view receives this one instance, so a choice made on the welcome page can be read
        ''' here in Validate.
        ''' </summary>
        Private wizardSettings As ChangeTrackerSettings

        Public Sub New(ByVal ContainerPanel As System.Windows.Forms.Panel, ByVal settings As ChangeTrackerSettings)
            MyBase.New(ContainerPanel)
            Me.wizardSettings = settings

        End Sub

        Protected Overrides Sub Initialize()
            ' The schedule page is left out at start; Validate is the only place that inserts it.
            ViewList.AddLast(WelcomeViewId)
            ViewList.AddLast(DeliverySelecteId)
        End Sub

        Protected Overrides Function CreateFormView(ByVal viewName As String) As Pelvera.Windows.Application.UI.FormView

            Select Case viewName
                Case WelcomeViewId
                    Return New WelcomeView(viewName, wizardSettings)
                Case DeliverySelecteId
                    Return New DeliverySelectionView(viewName, wizardSettings)
                Case ScheduleSelecteId
                    Return New ScheduleSettingsView(viewName, wizardSettings)
                Case Else
                    Return Nothing
            End Select


        End Function

        Protected Overrides Sub Validate()
            If Me.IsDirty Then
                Select Case NavigationState.ViewName

                    Case WelcomeViewId

                        If wizardSettings.ISScheduleMode Then
                            ' This check stops repeated validation of the welcome page from adding
                            ' the schedule page twice.
                            If Not ViewList.Contains(ScheduleSelecteId) Then

                                Dim welcomeNode As LinkedListNode(Of String) = ViewList.Find(WelcomeViewId)

                                If (welcomeNode IsNot Nothing) Then
                                    ' Inserting after welcome gives the order Welcome,
                                    ' ScheduleSel, DeliverySel, so scheduling is shown before
                                    ' delivery.
                                    Me.ViewList.AddAfter(welcomeNode, ScheduleSelecteId)
                                End If
                            End If
                        Else
                            If (ViewList.Contains(ScheduleSelecteId)) Then
                                ViewList.Remove((ScheduleSelecteId))
                            End If
                        End If
                End Select
            End If
            ' The flag is cleared whether or not the list changed, so the list is only adjusted
            ' again after a new edit.
            Me.IsDirty = False
            MyBase.Validate()
        End Sub
    End Class
End Namespace
