''' <summary>
''' Looks up the first ledger in a counter's ledgers that is flagged as default cash, returning
''' Nothing when the counter is Nothing, has no ledgers, or none is flagged.
''' </summary>
Public Module GetDefaultCash

    Function returndefaultcash(counter As Counter)
        Dim _cash As AccountLedger = Nothing
        If counter Is Nothing Then
            Return _cash
        End If
        If counter.Ledgers.Count > 0 Then
            For Each ledger As AccountLedger In counter.Ledgers
                If ledger.IsDefaultCash Then
                    _cash = ledger
                    Exit For
                End If
            Next

        End If


        Return _cash
    End Function


End Module
