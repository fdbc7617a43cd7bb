''' <summary>
''' Loan application data. Linked items such as the existing proposal, source and applicants are
''' reference objects carrying only an id. No object or list field is created here, so each stays
''' Nothing until assigned.
''' </summary>
Public NotInheritable Class LoanApplication
    ''' <summary>
    ''' The fields are public, with no properties or checks, so each value is stored exactly as
    ''' assigned and nothing here is computed from other fields.
    ''' </summary>
    Public omschrijving As String
    ''' <summary>
    ''' The status is held as an id wrapper like the linked records, so any integer can be set and 0
    ''' means unset.
    ''' </summary>
    Public status As ApplicationStatus
    Public bestaandePropositie As ExistingProposalReference
    Public afgeslotenDoor As ClosingUser
    Public acceptantWorkflowgroep As WorkflowGroupReference
    Public dossierVerantwoordelijkeWorkflowgroep As FileOwnerGroup
    Public bronvermelding As SourceReference
    Public aanbrengerPersoon As PersonReference
    Public aanbrengerOrganisatie As IntroducerOrganisation
    Public offertenummer As String
    ''' <summary>
    ''' Each of these two date strings is followed by its own Definitief flag.
    ''' </summary>
    Public aanvraagVerzonden As String
    Public aanvraagVerzondenDefinitief As Boolean
    Public uitbetalingsdatum As String
    Public uitbetalingsdatumDefinitief As Boolean
    ''' <summary>
    ''' These date fields are plain strings with no Definitief flag, and this class neither checks
    ''' nor converts their format.
    ''' </summary>
    Public akkoordBank As String
    Public contractOntvangen As String
    Public stukkenOpgevraagd As String
    Public contractVerzondenNaarKlant As String
    Public stukkenCompleet As String
    Public contractGetekendRetour As String
    Public getekendContractNaarMaatschappij As String
    Public contractVervaldatum As String
    ''' <summary>
    ''' This list is Nothing until assigned, so the caller must create it before adding applicants.
    ''' </summary>
    Public aanvragersParticulier As List(Of ApplicantReference)
    Public eersteAanvrager As PrimaryApplicant
    Public correspondentieadres As AddressReference
    Public financieringsdoel As String
    Public maatschappij As InsuranceCompany
    Public inkoopVia As PurchaseChannel
    ''' <summary>
    ''' Decimal amounts default to 0, so an amount that was never set cannot be told apart from an
    ''' amount of zero.
    ''' </summary>
    Public gewenstbedrag As Decimal
    Public gewenstMaandbedrag As Decimal
    Public aantalKinderen As Int32
    Public toelichting As String
    Public artikel As ProductArticle
    Public codeprovisiemijtype As String
    Public contractnummer As String
    Public leenbedrag As Decimal
    Public depot As Decimal
    Public blokkade As Boolean
    Public inlossaldo As Decimal
    Public uitTeBetalen As Decimal
    Public termijnbedrag As Decimal
    Public percentageDoorlopendKrediet As Decimal
    Public aflossingsvrij As Decimal
    Public nominaleMaandrente As Decimal
    Public effectieveJaarrente As Decimal
    ''' <summary>
    ''' Unlike the Decimal amounts around it, this field is an Integer and holds whole numbers only.
    ''' </summary>
    Public kredietvergoeding As Integer
    Public totaleKredietsom As Decimal
    ''' <summary>
    ''' Neither this term nor the end date string below is derived from the amounts in this class,
    ''' so each must be set on its own.
    ''' </summary>
    Public theoretischeLooptijd As Integer
    Public theoretischeEinddatum As String
    Public uitbetalingLand As String
    Public uitbetalingBank As String
    Public uitbetalingRekeningnummer As String
    Public uitbetalingBicnummer As String
    Public uitbetalingIbannummer As String

    ''' <summary>
    ''' Both flags are False until set.
    ''' </summary>
    Public toonindigimap As Boolean
    Public gearchiveerd As Boolean
End Class

''' <summary>
''' Reference classes hold only the id of the linked record; an unset id is 0.
''' </summary>
Public NotInheritable Class ExistingProposalReference
    ''' <summary>
    ''' Each reference is its own sealed class, so a field typed for one kind of link cannot be
    ''' given another kind, even though every one carries just an integer id.
    ''' </summary>
    Public id As Integer
End Class

Public NotInheritable Class ApplicantReference
    Public id As Integer
End Class

Public NotInheritable Class PersonReference
    Public id As Integer
End Class

Public NotInheritable Class SourceReference
    Public id As Integer
End Class

Public NotInheritable Class WorkflowGroupReference
    Public id As Integer
End Class

Public NotInheritable Class AddressReference
    Public id As Integer
End Class

Public NotInheritable Class ApplicationStatus
    Public id As Integer
End Class

Public NotInheritable Class ClosingUser
    Public id As Integer
End Class

Public NotInheritable Class FileOwnerGroup
    Public id As Integer
End Class

Public NotInheritable Class IntroducerOrganisation
    Public id As Integer
End Class

Public NotInheritable Class PrimaryApplicant
    Public id As Integer
End Class

Public NotInheritable Class InsuranceCompany
    Public id As Integer
End Class

Public NotInheritable Class PurchaseChannel
    Public id As Integer
End Class

Public NotInheritable Class ProductArticle
    Public id As Integer
End Class
