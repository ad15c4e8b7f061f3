Imports System.Threading

Public Module ModStacker
    '***********************************************************************************************
    ' Module   : ModStacker
    '***********************************************************************************************
    ' Comments : Management of general purpose stacker. (Ticket-stacker)
    '            This is a very important function for handling general tasks, for example:
    '            loading documents during the startup procedure, etc.
    '***********************************************************************************************
    Public CollTicketStaker As New Collection
    Public ContaTicket As Integer = 0
    Public DelayStacker As Integer = 10
    Public TicketLevel As Integer = 2
    Public CurrentTicket As Integer = 0
    Public OperationRun As Boolean = False
    Public KeepsTicketsAlive As Boolean = True
    Public IsTicketStakerEnabled As Boolean = False
    Public thTicket As Thread

    Public Sub WaitForMyTurnTicketStacker()

        If IsTicketStakerEnabled = True Then

            Dim CurrTicket As Integer = GetStackerTicket()

            While CurrentTicket <> CurrTicket
                Thread.Sleep(DelayStacker)
            End While

        End If

    End Sub


    Public Sub TurnTicketStackerCompleted()

        OperationRun = False

    End Sub

    Public Function GetStackerTicket() As Integer

        SyncLock CollTicketStaker

            'Next ticket...
            ContaTicket = ContaTicket + 1

            If ContaTicket = Integer.MaxValue Then
                ContaTicket = 1
            End If

            While True
                Try
                    CollTicketStaker.Add(ContaTicket, CStr(ContaTicket))
                    Exit While
                Catch ex As Exception
                    ConsWrite("Critical->GetStackerTicket: Recovered.", 0)
                End Try
            End While

            ' Read before the lock is released, or a caller that takes the next number at once
            ' would hand both callers the same ticket and leave the first one unclaimed.
            Return ContaTicket

        End SyncLock

    End Function

    Public Sub StartThreadTicket()

        ConsColor(ConsoleColor.Green)
        ConsWrite("Ticket Thread Stacker: Started.", 0)
        ConsColor(ConsoleColor.Gray)

        thTicket = New Thread(AddressOf ThreadTicket)
        thTicket.Start()

    End Sub

    Public Sub StopThreadTicket()

        ConsColor(ConsoleColor.Red)
        KeepsTicketsAlive = False
        ConsWrite("Ticket Thread Stacker: Terminated.", 0)
        ConsColor(ConsoleColor.Gray)

    End Sub

    Sub ThreadTicket()

        While KeepsTicketsAlive = True

            SyncLock CollTicketStaker

                If OperationRun = False Then

                    While True

                        Try

                            For k = 1 To CollTicketStaker.Count

                                CurrentTicket = CInt(CollTicketStaker(k))
                                CollTicketStaker.Remove(k)
                                OperationRun = True

                                Exit For
                            Next

                            Exit While

                        Catch ex As Exception
                            ConsWrite("Critical->Remove: Recovered.", 0)
                        End Try

                    End While

                End If

            End SyncLock

            Thread.Sleep(DelayStacker)

        End While

    End Sub

End Module
