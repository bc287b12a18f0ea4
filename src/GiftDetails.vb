Option Strict On

Imports System.Windows.Forms
Imports System

''' <summary>
''' Public fields, one set per giftee; each Joint field pairs with its Grantor field for the second
''' grantor.
''' </summary>
Public Class GiftDetails

   ' the following definition of members is provided to get around not being able to assign an array to the process object 
   Public GifteeName As String
   Public GifteeResultAmount As Decimal

   Public InsurancePremiumGift As Boolean

   Public GrantorDeliveredAmount As Decimal
   Public JointGrantorDeliveredAmount As Decimal

   Public GrantorLifeTimeExclusionUsed As Decimal
   Public JointGrantorLifeTimeExclusionUsed As Decimal

   Public GrantorGiftTaxExclusionAmount As Decimal
   Public JointGrantorGiftTaxExclusionAmount As Decimal

   Public GrantorTaxAmount As Decimal
   Public JointGrantorTaxAmount As Decimal

   ''' <summary>
   ''' Created per instance, so each gift keeps its own trace lines.
   ''' </summary>
   Public TraceLines As New ArrayList

End Class
