' Handles the OK button of the fCopia form: the setter takes sender and event args as a two-item
' array, then closes that form while holding ticket 1 of the turn stacker.
Partial Public Class documental
    Partial Public Class _fCopia10
        Inherits System.Windows.Forms.Form

        Public Property BOK_CLICK()
            Get
            End Get
            Set(ByVal Value)

                Dim sender, e


                sender = Value(0)
                e = Value(1)

                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                InternalReflection.GetObjectContainer("fCopia").Close()
                InternalReflection.RT_TurnTicketStackerCompleted(1)

            End Set
        End Property

    End Class
End Class
