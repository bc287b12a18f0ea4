' Carries flags, names, birth dates and item references describing an owner and a joint owner in
' public fields, with no logic of its own to check or fill them.
Option Strict On
Imports System

Friend Class OwnerDetails
   ' ownerRoutines
   Public OwnerNotFound As Boolean = False
   Public OwnerDead As Boolean = False
   Public OwnerIsAPerson As Boolean = False
   Public OwnerIsASpouse As Boolean = False
   Public OwnerIsSourceOfFunds As Boolean = False
   Public OwnerIsIrrevocableTrust As Boolean = False
   Public OwnerIs3rdParty As Boolean = False
   ''' <summary>
   ''' Birth dates that are never assigned hold Date's default value rather than Nothing, since Date
   ''' is a value type.
   ''' </summary>
   Public OwnerBirthDate As Date

   Public JointOwnerExists As Boolean = False
   Public JointOwnerNotFound As Boolean = False
   Public JointOwnerDead As Boolean = False
   Public JointOwnerIsAPerson As Boolean = False
   Public JointOwnerIsASpouse As Boolean = False
   Public JointOwnerIsSourceOfFunds As Boolean = False
   Public JointOwnerIsIrrevocableTrust As Boolean = False
   Public JointOwnerIs3rdParty As Boolean = False
   Public JointOwnerBirthDate As Date

   Public ObjectIsInsurancePolicy As Boolean = False

   Public OwnerNotFoundErrMsg As String
   Public OwnerTitle As String
   Public OwnerPersonName As String
   ''' <summary>
   ''' OwnerObject and JointOwnerObject start as Nothing and stay so until a caller assigns them.
   ''' </summary>
   Public OwnerObject As PlanItem = Nothing

   Public JointOwnerTitle As String
   Public JointOwnerPersonName As String
   Public JointOwnerObject As PlanItem = Nothing


End Class
