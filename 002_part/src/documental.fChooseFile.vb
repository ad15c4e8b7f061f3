' Dialog form that aborts its registered threads when closing and closes itself when its OK action
' arrives through a property setter.
Option Explicit On
Imports System.Threading

Partial Public Class documental

    Partial Public Class _fChooseFile12
        Inherits System.Windows.Forms.Form

        Public MyFillCollection As New Collection
        Public MyFillNameCollection As New Collection
        Public MyThreadsToKill As New Collection
        Public __MyTimer As New System.Windows.Forms.Timer


        ''' <summary>
        ''' Points MyParent at this form and gives the timer a one-second interval and a Tick
        ''' handler without starting it.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            MyParent = Me
            Name = "fChooseFile"
            __MyTimer.Interval = 1000
            AddHandler __MyTimer.Tick, AddressOf __MyInterval
        End Sub

        Private Sub Auto_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            Dim aThread
            For Each aThread In MyThreadsToKill
                Try
                    ' Exceptions are swallowed per thread, so one failed abort doesn't stop the
                    ' rest from being aborted.
                    aThread.Abort()
                Catch
                End Try
            Next
        End Sub

        Public Property BOK_CLICK()
            Get
            End Get
            Set(ByVal Value)
                Dim sender = Value(0)
                Dim e = Value(1)


                ' The close is bracketed by a wait and a completion on ticket stacker 1, and
                ' completion runs even when no valid form is found.
                InternalReflection.RT_WaitForMyTurnTicketStacker(1)
                If InternalReflection.IsFormValid("fChooseFile") Then
                    InternalReflection.GetObjectContainer("fChooseFile").Close()
                End If
                InternalReflection.RT_TurnTicketStackerCompleted(1)

            End Set
        End Property


    End Class
End Class
