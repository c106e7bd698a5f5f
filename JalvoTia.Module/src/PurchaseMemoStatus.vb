''' <summary>
''' Top-level name for the purchase memo status used in criteria outside PurchaseMemo. The value
''' must equal the stored PurchaseMemo.MemoStatus: Completed (1) is the status whose lines enter
''' stock.
''' </summary>
Public Enum PurchaseMemoStatus
    Completed = 1
End Enum
