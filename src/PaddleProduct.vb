Option Explicit On

''' <summary>
''' Filled by property name from the JSON of the product/data answer; the tests expect each
''' ProductFileData property to equal the same-named one here.
''' </summary>
Class PaddleProduct
    Property ProductId As String
    Property ProductName As String
    Property VendorName As String
    Property TrialType As TrialType
    Property TrialText As String
    Property TrialLength As Integer
    Property LastRefreshDate As Date
    Property LastVerifyDate As Date
    Property LastSuccessfulVerifiedDate As Date
    Property BasePrice As Decimal
    Property CurrentPrice As Decimal
    Property DiscountPercent As Decimal
    Property Currency As String
    Property ImagePath As String
    Property ImageUrl As String
    Property ProductType As ProductType
    Property CanForceExit As Boolean
    Property WillContinueAtTrialEnd As Boolean
    Property RecurringBasePrice As Decimal
    Property SubscriptionPlanLength As Integer
    Property SubscriptionPlanType As SubscriptionPlanType
    Property SubscriptionTrialLength As Integer
End Class

Enum TrialType
    None
    TimeLimited
End Enum

Enum ProductType
    OneOff
    Subscription
End Enum

''' <summary>
''' The service's value is read by name, as in Month; member order fixes the numbers, Day being 0
''' and Year 3.
''' </summary>
Enum SubscriptionPlanType
    Day
    Week
    Month
    Year
End Enum
