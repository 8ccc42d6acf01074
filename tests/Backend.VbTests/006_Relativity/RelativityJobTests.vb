Imports System.IO
Imports Microsoft.Win32
Imports Relativity
Imports Relativity.Query

Namespace RelativityTests
	' Tests changing process-wide state run alone: setting an environment variable while other threads read
	' theirs can crash Mono (R4); the settings of kCura.Utility and kCura.Data (020's UtilityTests).
	<CollectionDefinition("Environment", DisableParallelization:=True)>
	Public Class EnvironmentCollection
	End Class

	''' <summary>
	''' UtilityTests joins this same collection, so its settings and clock changes and R4's registry
	''' variable never overlap with each other or with tests in another collection.
	''' </summary>
	<Collection("Environment")>
	Public Class RelativityJobTests

		''' <summary>
		''' Builds a field descriptor whose column name comes from SqlNameHelper, so "Page Count"
		''' gets the column "PageCount" that R1 checks. RelativityRuleTests reuses it, which is why
		''' it is Friend Shared.
		''' </summary>
		Friend Shared Function Field(name As String, type As FieldTypeHelper.FieldType) As ViewFieldInfo
			Return New ViewFieldInfo() With {.DisplayName = name, .AvfColumnName = SqlNameHelper.GetSqlFriendlyName(name), .FieldType = type}
		End Function

		' R1: a query with conditions and hints, cloned.
		<Fact>
		Public Sub R1_QueryWithConditionsClonesWithItsHints()
			Dim pages As New Condition, custodian As New Condition
			' The builder fills the condition passed to it in place, with the field as primary
			' operand and 5 as its first additional operand.
			ComparableConditionBuilder(Of Integer).BuildGreaterThanCondition(pages, Field("Page Count", FieldTypeHelper.FieldType.Integer), 5)
			GenericTextConditionBuilder.BuildLikeCondition(custodian, Field("Custodian", FieldTypeHelper.FieldType.Varchar), "smith")
			Dim q As New Relativity.Query.Query("Document", Relativity.Query.Query.QueryType.Full)
			' Or-ing two conditions gives one container condition. Enumerating it yields [pages,
			' Or, custodian], which the assertions below index.
			q.Conditions.Add(pages Or custodian)
			' Options.Parse reads space-separated name:value pairs.
			q.Options = Options.Parse("maxdop:4 hashjoin:true waitfor:30")

			' Every assertion below reads the copy only, so they show that conditions and options
			' both survive Clone.
			Dim copy = q.Clone()
			Dim terms = copy.Conditions(0).Cast(Of Object)().ToList()
			Assert.Equal(Condition.ConditionType.ContainerExpression, copy.Conditions(0).Type)
			Assert.Equal(BooleanOperator.Or, terms(1))
			Assert.Equal("PageCount", DirectCast(terms(0), Condition).PrimaryOperand.AvfColumnName)
			Assert.Equal(5, DirectCast(terms(0), Condition).AdditionalOperands.Item(0))
			' With a configured maximum of 8, the requested MAXDOP 4 is under it and stays 4.
			Assert.Equal({"HASH JOIN", "MAXDOP 4"}, copy.CoalesceOptions().GetQueryHintString(8).ToArray())
			Assert.Equal(30, copy.CoalesceOptions().WaitFor)
		End Sub

		' R2: enum and type helpers.
		<Fact>
		Public Sub R2_HelpersParseAndListTheirValues()
			' Parse accepts the display text, including its space.
			Assert.Equal(FieldTypeHelper.FieldType.LayoutText, FieldTypeHelper.Parse("Layout Text"))
			Assert.True(FieldCategoryHelper.IsReflected(FieldCategoryHelper.Parse("MultiReflected")))
			Assert.Equal("Native Only", ProductionTypeHelper.GetCodeNameString(ProductionType.NativesOnly))
			' GetAllTypes returns a table, and the test expects four rows in it.
			Assert.Equal(4, ProductionTypeHelper.GetAllTypes().Rows.Count)
			Assert.Equal(ButtonVisibility.ShowUnlink, ListOptionsTypeHelper.Parse("ShowUnlink"))
			Assert.Equal(ObjectRule.MassActionVisibility, ObjectRuleTypeHelper.Parse("MassActionVisibility"))
			' GetValues is indexed by the enum member to give its label.
			Assert.Equal("Everyone", GroupType.GetValues()(GroupType.Type.Everyone))
		End Sub

		' R3: naming helpers.
		<Fact>
		Public Sub R3_NamingHelpersBuildNames()
			' Spaces and parentheses are dropped, so "Date Sent (UTC)" becomes "DateSentUTC".
			Assert.Equal("DateSentUTC", SqlNameHelper.GetSqlFriendlyName("Date Sent (UTC)"))
			Assert.Equal("RI_1234", RelationalIndexHelper.GetRelationalIndexColumnName(1234))
			Assert.Equal("IX_1234_RI", RelationalIndexHelper.GetRelationalIndexFieldIndexColumnIndexName(1234))
			Assert.Equal("DOC7_NATIVE", FileIdentifierHelper.CreateIdentifierForNative(7))
			Assert.Equal("5_ABC0001", FileIdentifierHelper.CreateIdentifierForProductionImage(5, "ABC0001"))
			Assert.Equal("relativity/oauth2clientsecret/abc", SecretStorePathHelper.GetOAuth2ClientSecretPath("abc"))
			' Only the file name with ".dll" is listed; the bare name "kCura.Data" gives False.
			Assert.True(DeprecatedAssemblies.IsBlacklistedDll("kCura.Data.dll"))
			Assert.False(DeprecatedAssemblies.IsBlacklistedDll("kCura.Data"))
		End Sub

		' R4: the install directory from the registry (Mono's registry, in a folder of its own).
		<Fact>
		Public Sub R4_InstallDirComesFromTheRegistry()
			' The "N" format gives the GUID without hyphens, so each run gets a new, empty
			' registry folder.
			Dim store = Path.Combine(Path.GetTempPath(), "vbtests-registry-" & Guid.NewGuid().ToString("N"))
			' The variable is set before the key is created, so the write below lands in the
			' temporary store.
			Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", store)
			Try
				Using key = Registry.LocalMachine.CreateSubKey("SOFTWARE\kCura\Relativity\FeaturePaths")
					key.SetValue("BaseInstallDir", "D:\Relativity\")
				End Using
				' The value comes back exactly as written, trailing backslash included.
				Assert.Equal("D:\Relativity\", SystemConfigHelper.GetInstallDirFromRegistry)
			Finally
				' Finally clears the variable and deletes the store even when the assertion fails,
				' so no later test sees this registry.
				Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Nothing)
				If Directory.Exists(store) Then Directory.Delete(store, True)
			End Try
		End Sub

	End Class
End Namespace
