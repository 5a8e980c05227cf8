Imports System.ComponentModel
Imports QuataRo.Tariscope.Common

Public Class EnumLocalizerTests

    <Fact>
    Public Sub ValuesShowTheirLocalizedDescriptionOrName()
        ' Localize returns a member's description text, so International and Callsplit show as
        ' "International" and "Call split".
        Assert.Equal("International", EnumLocalizer.EnumDataSource(Of EnumCallType).Localize(EnumCallType.International))
        Assert.Equal("Call split", EnumLocalizer.EnumDataSource(Of EnumTerminateReason).Localize(EnumTerminateReason.Callsplit))
        ' A member without a description is shown by its name.
        Assert.Equal("DataTransferDuration", EnumLocalizer.EnumDataSource(Of EnumCallType).Localize(EnumCallType.DataTransferDuration))
        ' ToString of the last entry in AvailableActions gives the member name
        ' "DatabaseUnavailable".
        Assert.Equal("DatabaseUnavailable", MediationActionTypeClass.AvailableActions.Last().ToString())
    End Sub

    <Fact>
    Public Sub TypeConverterOfTheEnumTurnsTheTextBackIntoTheValue()
        Dim converter = TypeDescriptor.GetConverter(GetType(CallDirection))
        ' TypeDescriptor must hand back the localizer's own converter for the enum, not the
        ' default one.
        Assert.IsType(Of EnumLocalizer.EnumTypeConverter)(converter)
        Assert.Equal("Outgoing", converter.ConvertToString(CallDirection.Outgoing))
        Assert.Equal(CallDirection.Transit, converter.ConvertFromString("Transit"))
        ' The reverse lookup also accepts description text, so "Not answered" resolves to
        ' RecordTypeEnum.NotAnswered.
        Assert.Equal(RecordTypeEnum.NotAnswered, TypeDescriptor.GetConverter(GetType(RecordTypeEnum)).ConvertFromString("Not answered"))
    End Sub

End Class
