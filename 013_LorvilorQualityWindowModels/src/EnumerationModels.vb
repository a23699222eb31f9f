' Declares the enumerations used by the quality models, each member carrying a
' System.ComponentModel Description attribute that holds its display text. Members take values
' counting from 0 in declared order, so reordering or inserting members changes the number each
' name maps to.
Imports System.ComponentModel

Public Enum DeadbandType
    <Description("Specification Deadband")> SPEC_Deadband
    <Description("CPL/SPL (Control/Spec Percent)")> CPL_SPL_Percent
    <Description("Absolute Deadband")> Absolute_Deadband
End Enum

Public Enum DefaultLookupType
    <Description("No Default Lookup")> None
    <Description("Default from Field...")> VariableNumber
    <Description("Default from Previous Record")> PreviousRecord
End Enum

Public Enum InspectionResultGroup
    <Description("Result Group Inspection Level")> ResultGroup
    <Description("Document Inspection Level")> Document
End Enum

Public Enum RuleType
    <Description("Marginal Rule")> Marginal
    <Description("Warning Rule")> Warning
    <Description("Reject Rule")> Reject
End Enum

''' <summary>
''' Measurements is member 0, so it is the default value of any unassigned StatisticGroup variable.
''' </summary>
Public Enum StatisticGroup
    ''' <summary>
    ''' Represents the default Measurements Group (ie the Group with the ID of 1).
    ''' </summary>
    ''' <remarks>All Groups have this group.</remarks>
    <Description("Measurements")> Measurements
    <Description("Statistics")> Statistics
    <Description("Specifications")> Specifications
    <Description("User Defined Statistics and Specifications")> UserDefined
End Enum

Public Enum WorkflowAction
    <Description("Do Nothing")> DoNothing
    <Description("Deliver Attachment")> DeliverAttachment
End Enum

Public Enum TestType
    ''' <summary>
    ''' SPC is set to 1 explicitly, so the default value 0 of a TestType variable matches no named
    ''' member.
    ''' </summary>
    <Description("SPC")> SPC = 1
End Enum
