''' <summary>
''' Exposes one property for each of six configuration sections: close bill, VAT, waiter validation,
''' entry point, text and POS.
''' </summary>
Public Interface IPaymentManagerConfiguration

    Property [CloseBillConfiguration]() As CloseBillConfiguration

    Property [VATConfiguration]() As VATConfiguration

    Property [WaiterValidationConfiguration]() As WaiterValidationConfiguration

    Property [EntryPointConfiguration]() As EntryPointConfiguration

    Property [TextConfiguration]() As TextConfiguration

    Property [POSConfiguration]() As POSConfiguration

End Interface
