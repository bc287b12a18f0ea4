Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module MyResources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Forecaster3.MyResources", GetType(MyResources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Account36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Account36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ArrangeByRank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ArrangeByRank", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Back28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Back28", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Beneficiary36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Beneficiary36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property CalculateForecast() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CalculateForecast", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property CalculateForecast36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CalculateForecast36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cancel28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cancel28", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cancel281() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cancel281", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cost36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cost36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DeleteAccount36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DeleteAccount36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DeleteBeneficiary36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DeleteBeneficiary36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DeleteCost36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DeleteCost36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DeleteDeposit36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DeleteDeposit36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property deleteparameterchange36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("deleteparameterchange36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DeletePerson36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DeletePerson36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DeleteTransfer36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DeleteTransfer36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DeleteWithdrawal36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DeleteWithdrawal36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Deposit36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Deposit36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property disclaimer() As String
            Get
                Return ResourceManager.GetString("disclaimer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property disclaimerpro() As String
            Get
                Return ResourceManager.GetString("disclaimerpro", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property EasyQuickForecast36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EasyQuickForecast36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property EditAccount36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EditAccount36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property EditBeneficiary36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EditBeneficiary36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property EditCost36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EditCost36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property EditDeposit36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EditDeposit36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property editparameterchange36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("editparameterchange36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property EditParameters36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EditParameters36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property EditPerson36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EditPerson36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property EditTransfer36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EditTransfer36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property EditWithdrawal36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EditWithdrawal36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Finish28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Finish28", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Forecaster36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Forecaster36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property forecasterLogo2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("forecasterLogo2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property forecasterLogo2_trans() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("forecasterLogo2_trans", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property GetDefault() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GetDefault", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpAccountResults1() As String
            Get
                Return ResourceManager.GetString("HelpAccountResults1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpAccounts01() As String
            Get
                Return ResourceManager.GetString("HelpAccounts01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpAccounts02() As String
            Get
                Return ResourceManager.GetString("HelpAccounts02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpAccounts1() As String
            Get
                Return ResourceManager.GetString("HelpAccounts1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpAccounts2() As String
            Get
                Return ResourceManager.GetString("HelpAccounts2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpAccounts3() As String
            Get
                Return ResourceManager.GetString("HelpAccounts3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpAccounts4() As String
            Get
                Return ResourceManager.GetString("HelpAccounts4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helpaccountscustom() As String
            Get
                Return ResourceManager.GetString("helpaccountscustom", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpAnnuities01() As String
            Get
                Return ResourceManager.GetString("HelpAnnuities01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpAnnuities02() As String
            Get
                Return ResourceManager.GetString("HelpAnnuities02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpAnnuities1() As String
            Get
                Return ResourceManager.GetString("HelpAnnuities1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpAnnuities2() As String
            Get
                Return ResourceManager.GetString("HelpAnnuities2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpAnnuities3() As String
            Get
                Return ResourceManager.GetString("HelpAnnuities3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpAnnuities4() As String
            Get
                Return ResourceManager.GetString("HelpAnnuities4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helpannuitiesvariables3() As String
            Get
                Return ResourceManager.GetString("helpannuitiesvariables3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helpannuityresults1() As String
            Get
                Return ResourceManager.GetString("helpannuityresults1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpBeneficiaries01() As String
            Get
                Return ResourceManager.GetString("HelpBeneficiaries01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpBeneficiaries02() As String
            Get
                Return ResourceManager.GetString("HelpBeneficiaries02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpBeneficiaries1() As String
            Get
                Return ResourceManager.GetString("HelpBeneficiaries1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helpcalculationresults1() As String
            Get
                Return ResourceManager.GetString("helpcalculationresults1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helpchartresults1() As String
            Get
                Return ResourceManager.GetString("helpchartresults1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helpchartresults2() As String
            Get
                Return ResourceManager.GetString("helpchartresults2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpCosts01() As String
            Get
                Return ResourceManager.GetString("HelpCosts01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpCosts02() As String
            Get
                Return ResourceManager.GetString("HelpCosts02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpCosts1() As String
            Get
                Return ResourceManager.GetString("HelpCosts1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helpdecisionrulescharts() As String
            Get
                Return ResourceManager.GetString("helpdecisionrulescharts", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helpdecisionrulesdataentry() As String
            Get
                Return ResourceManager.GetString("helpdecisionrulesdataentry", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helpdecisionrulesnumbers() As String
            Get
                Return ResourceManager.GetString("helpdecisionrulesnumbers", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpDeposits01() As String
            Get
                Return ResourceManager.GetString("HelpDeposits01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpDeposits02() As String
            Get
                Return ResourceManager.GetString("HelpDeposits02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpDeposits1() As String
            Get
                Return ResourceManager.GetString("HelpDeposits1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helpinsuranceresults1() As String
            Get
                Return ResourceManager.GetString("helpinsuranceresults1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpInsurances01() As String
            Get
                Return ResourceManager.GetString("HelpInsurances01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpInsurances02() As String
            Get
                Return ResourceManager.GetString("HelpInsurances02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpInsurances1() As String
            Get
                Return ResourceManager.GetString("HelpInsurances1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpInsurances2() As String
            Get
                Return ResourceManager.GetString("HelpInsurances2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpInsurances3() As String
            Get
                Return ResourceManager.GetString("HelpInsurances3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helpiraresults1() As String
            Get
                Return ResourceManager.GetString("helpiraresults1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpIras01() As String
            Get
                Return ResourceManager.GetString("HelpIras01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpIras02() As String
            Get
                Return ResourceManager.GetString("HelpIras02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpIras1() As String
            Get
                Return ResourceManager.GetString("HelpIras1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpIras2() As String
            Get
                Return ResourceManager.GetString("HelpIras2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpIras3() As String
            Get
                Return ResourceManager.GetString("HelpIras3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helpmontecarlohistogram() As String
            Get
                Return ResourceManager.GetString("helpmontecarlohistogram", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helpmontecarloprobabilities() As String
            Get
                Return ResourceManager.GetString("helpmontecarloprobabilities", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpParameterChanges01() As String
            Get
                Return ResourceManager.GetString("HelpParameterChanges01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpParameterChanges02() As String
            Get
                Return ResourceManager.GetString("HelpParameterChanges02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpParameters01() As String
            Get
                Return ResourceManager.GetString("HelpParameters01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpParameters1() As String
            Get
                Return ResourceManager.GetString("HelpParameters1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpParameters2() As String
            Get
                Return ResourceManager.GetString("HelpParameters2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpParameters3() As String
            Get
                Return ResourceManager.GetString("HelpParameters3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpParameters4() As String
            Get
                Return ResourceManager.GetString("HelpParameters4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property helppensionresults1() As String
            Get
                Return ResourceManager.GetString("helppensionresults1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpPensions01() As String
            Get
                Return ResourceManager.GetString("HelpPensions01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpPensions02() As String
            Get
                Return ResourceManager.GetString("HelpPensions02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpPensions1() As String
            Get
                Return ResourceManager.GetString("HelpPensions1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpPensions2() As String
            Get
                Return ResourceManager.GetString("HelpPensions2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpPensions3() As String
            Get
                Return ResourceManager.GetString("HelpPensions3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpPensions4() As String
            Get
                Return ResourceManager.GetString("HelpPensions4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpPensions5() As String
            Get
                Return ResourceManager.GetString("HelpPensions5", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpPersons01() As String
            Get
                Return ResourceManager.GetString("HelpPersons01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpPersons02() As String
            Get
                Return ResourceManager.GetString("HelpPersons02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpPersons1() As String
            Get
                Return ResourceManager.GetString("HelpPersons1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpPersons2() As String
            Get
                Return ResourceManager.GetString("HelpPersons2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpQuickbuild1() As String
            Get
                Return ResourceManager.GetString("HelpQuickbuild1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpQuickbuild2() As String
            Get
                Return ResourceManager.GetString("HelpQuickbuild2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpQuickbuild3() As String
            Get
                Return ResourceManager.GetString("HelpQuickbuild3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpQuickbuild4() As String
            Get
                Return ResourceManager.GetString("HelpQuickbuild4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpQuickbuild5() As String
            Get
                Return ResourceManager.GetString("HelpQuickbuild5", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpQuickbuild6() As String
            Get
                Return ResourceManager.GetString("HelpQuickbuild6", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpQuickbuild7() As String
            Get
                Return ResourceManager.GetString("HelpQuickbuild7", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpQuickbuild8() As String
            Get
                Return ResourceManager.GetString("HelpQuickbuild8", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpQuickbuild9() As String
            Get
                Return ResourceManager.GetString("HelpQuickbuild9", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpSummary01() As String
            Get
                Return ResourceManager.GetString("HelpSummary01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpSummary02() As String
            Get
                Return ResourceManager.GetString("HelpSummary02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpSummary1() As String
            Get
                Return ResourceManager.GetString("HelpSummary1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpTransfers01() As String
            Get
                Return ResourceManager.GetString("HelpTransfers01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpTransfers02() As String
            Get
                Return ResourceManager.GetString("HelpTransfers02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpTransfers1() As String
            Get
                Return ResourceManager.GetString("HelpTransfers1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpWithdrawals01() As String
            Get
                Return ResourceManager.GetString("HelpWithdrawals01", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpWithdrawals02() As String
            Get
                Return ResourceManager.GetString("HelpWithdrawals02", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property HelpWithdrawals1() As String
            Get
                Return ResourceManager.GetString("HelpWithdrawals1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property marketsimulation() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("marketsimulation", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property marketsimulation28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("marketsimulation28", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property More28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("More28", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NewForecast36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NewForecast36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Open36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Open36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property parameterchange36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("parameterchange36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Pencil28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Pencil28", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Person36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Person36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property RunMonteCarlo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RunMonteCarlo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property RunMonteCarlo28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RunMonteCarlo28", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property RunMonteCarlo32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RunMonteCarlo32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property RunMonteCarlo36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RunMonteCarlo36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property RunMonteCarlo48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RunMonteCarlo48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Save36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Save36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property softwarelicenseagreement() As String
            Get
                Return ResourceManager.GetString("softwarelicenseagreement", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SpecifyParameters36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SpecifyParameters36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property taxreliefactof2001() As String
            Get
                Return ResourceManager.GetString("taxreliefactof2001", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property the2003taxact() As String
            Get
                Return ResourceManager.GetString("the2003taxact", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Transfer36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Transfer36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property webbrowserbackground() As String
            Get
                Return ResourceManager.GetString("webbrowserbackground", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Withdrawal36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Withdrawal36", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
