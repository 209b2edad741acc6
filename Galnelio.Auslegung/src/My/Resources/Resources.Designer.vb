Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Galnelio.Auslegung.My.Resources.Resources", GetType(Resources).Assembly)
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
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property CXMLKombination_AnzahlModule() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_AnzahlModule", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_AnzahlWechselrichterTypen() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_AnzahlWechselrichterTypen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_AnzahllModulverteiler() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_AnzahllModulverteiler", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_AutarkieGradAbsolut() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_AutarkieGradAbsolut", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_AutarkieGradOhneSpeicherAbsolut() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_AutarkieGradOhneSpeicherAbsolut", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_BezogenNetzOhneSpeicherkWh() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_BezogenNetzOhneSpeicherkWh", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_BezogenNetz_kWh() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_BezogenNetz_kWh", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_DirektverbrauchOhneSpeicherkWh() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_DirektverbrauchOhneSpeicherkWh", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_DirektverbrauchkWh() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_DirektverbrauchkWh", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_EigenverbrauchsquoteAbsolut() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_EigenverbrauchsquoteAbsolut", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_EigenverbrauchsquoteOhneSpeicherAbsolut() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_EigenverbrauchsquoteOhneSpeicherAbsolut", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_EingespeistNetzOhneSpeicherkWh() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_EingespeistNetzOhneSpeicherkWh", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_EingespeistNetz_kW() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_EingespeistNetz_kW", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_GesamtErtrag_kWh() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_GesamtErtrag_kWh", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_GesamtPVLeistung_W() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_GesamtPVLeistung_W", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_GesamtZyklen() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_GesamtZyklen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_Information() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_Information", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_Leistungsverhaeltnis_Prozent() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_Leistungsverhaeltnis_Prozent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_ManuellBearbeitet() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_ManuellBearbeitet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_ModuleVariationDurchgeführt() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_ModuleVariationDurchgeführt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_PVSpeicher() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_PVSpeicher", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_Phaseanschiefstlast_W() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_Phaseanschiefstlast_W", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_SpeicherVerlustekWh() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_SpeicherVerlustekWh", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_Stromgestehungskosten() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_Stromgestehungskosten", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_TeilZyklen() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_TeilZyklen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_Verschaltung() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_Verschaltung", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_VerschaltungWieOft() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_VerschaltungWieOft", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLKombination_Verschaltungen() As String
            Get
                Return ResourceManager.GetString("CXMLKombination_Verschaltungen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLAttribut_Anzahl() As String
            Get
                Return ResourceManager.GetString("CXMLAttribut_Anzahl", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CXMLAttribut_Typ() As String
            Get
                Return ResourceManager.GetString("CXMLAttribut_Typ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KabelListenElementName() As String
            Get
                Return ResourceManager.GetString("KabelListenElementName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property constReadErr() As String
            Get
                Return ResourceManager.GetString("constReadErr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property constStackTrace() As String
            Get
                Return ResourceManager.GetString("constStackTrace", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
