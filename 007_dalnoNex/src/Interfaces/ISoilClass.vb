' Declares a dual COM interface that yields a soil classification string. A client sets write-only
' table names and field names for each data source, along with key values and the method. It then
' reads Classification, the only readable member, so none of the inputs can be read back.
Namespace Interfaces


<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
Public Interface ISoilClass


   ''' <summary>
   ''' Enumeration of the soil classification methods supported in belleLia
   ''' </summary>
   Enum SoilClassFunctions
      ''' <summary>
      ''' Values run without gaps from &amp;H1 to &amp;H18 (1 to 24). None is zero, so an
      ''' uninitialised variable of this enum holds no defined member.
      ''' </summary>
      gr_SC_AASHTOGroupIndex = &H1
      gr_SC_AASHTOGroupIndex95 = &H2
      gr_SC_AASHTOSymbol = &H3
      gr_SC_ACE_FrostClass = &H4
      gr_SC_ASTMDesc = &H5
      gr_SC_ASTMFullDesc = &H6
      gr_SC_ASTMName = &H7
      gr_SC_ASTMSymbol = &H8
      gr_SC_BSIDesc = &H9
      gr_SC_BSIFullDesc = &HA
      gr_SC_BSIName = &HB
      gr_SC_BSISymbol = &HC
      gr_SC_ILDOH_Textural_Class = &HD
      gr_SC_MNDOT_Textural_Class = &HE
      gr_SC_OHDOT_Group_Index = &HF
      gr_SC_OHDOTSymbol = &H10
      gr_SC_USDA_Textural_Class = &H11
      gr_SC_ISDesc = &H12
      gr_SC_ISFullDesc = &H13
      gr_SC_ISName = &H14
      gr_SC_ISSymbol = &H15
      ''' <summary>
      ''' The three plasticity members come last (&amp;H16 to &amp;H18) rather than beside their
      ''' standards. Renumbering existing members would change the values compiled clients pass.
      ''' </summary>
      gr_SC_ASTMSymbolPlasticity = &H16
      gr_SC_BSISymbolPlasticity = &H17
      gr_SC_ISSymbolPlasticity = &H18
   End Enum


   WriteOnly Property CIField() As String
   WriteOnly Property CITable() As String

   ReadOnly Property Classification() As String

   WriteOnly Property ClassificationMethod() As SoilClassFunctions

   WriteOnly Property PercentFinerField2ndary() As String
   WriteOnly Property PercentFinerField() As String

   WriteOnly Property GradingOverrideField() As String

   WriteOnly Property LiquidLimitField() As String

   WriteOnly Property OrganicField() As String

   WriteOnly Property PlasticLimitField() As String

   WriteOnly Property ParticleSizeField2ndary() As String
   WriteOnly Property ParticleSizeField() As String

   ''' <summary>
   ''' All key values go through one String.
   ''' </summary>
   WriteOnly Property KeyValues() As String

   WriteOnly Property AtterbergTable() As String
   WriteOnly Property GradingOverrideTable() As String
   WriteOnly Property OrganicTable() As String
   WriteOnly Property ParticleSizeTable2ndary() As String
   WriteOnly Property ParticleSizeTable() As String

End Interface
End Namespace
