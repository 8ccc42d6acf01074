/*
 * Shared contract shapes: enums for field types and parent reflection, a public paging interface,
 * and internal interfaces that group metadata with actions, creation and modification stamps, and
 * keywords with notes.
 */
using System;
using System.Collections.Generic;

namespace Relativity.Services.Interfaces.Shared.Models
{
    /// <summary>
    /// Empty sits at -1 so that Varchar keeps 0; default(FieldTypeEnum) is therefore Varchar, not
    /// Empty.
    /// </summary>
    public enum FieldTypeEnum
    {
        Empty = -1,
        Varchar = 0,
        Integer = 1,
        Date = 2,
        Boolean = 3,
        Text = 4,
        Code = 5,
        Decimal = 6,
        Currency = 7,
        MultiCode = 8,
        File = 9,
        Object = 10,
        User = 11,
        LayoutText = 12,
        Objects = 13,
        OffTableText = 14
    }

    /// <summary>
    /// CurrentStartIndex and ResultCount place one page within TotalCount results.
    /// </summary>
    public interface IPagedResponse
    {
        int CurrentStartIndex { get; set; }
        int ResultCount { get; set; }
        int TotalCount { get; set; }
        Action FirstPage { get; set; }
        Action PreviousPage { get; set; }
        Action NextPage { get; set; }
        Action LastPage { get; set; }
    }

    internal interface IHaveMetaAndActions
    {
        Meta Meta { get; set; }

        List<Action> Actions { get; set; }
    }

    internal interface IHaveCreatedAndModified
    {
        DateTime CreatedOn { get; set; }

        DisplayableObjectIdentifier CreatedBy { get; set; }

        DisplayableObjectIdentifier LastModifiedBy { get; set; }

        DateTime LastModifiedOn { get; set; }
    }

    internal interface IHaveKeywordsAndNotes
    {
        string Keywords { get; set; }

        string Notes { get; set; }
    }
    
    /// <summary>
    /// No member holds 0, so default(ParentReflectionTypeEnum) matches no named member; Empty is
    /// -1.
    /// </summary>
    public enum ParentReflectionTypeEnum
    {
        Empty = -1,
        Parent = 1,
        GrandParent = 2
    }
}
