using System;
using System.Collections.Generic;
using System.Linq;

using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Represents a C#/VB class, struct or interface definition.
    /// </summary>
    public abstract class TypeDefinition
    {
        #region Member Variables

        private readonly List<MemberDeclarationItem> _constructors;
        private readonly List<MemberDeclarationItem> _fields;
        private readonly List<MemberDeclarationItem> _properties;
        private readonly List<MemberDeclarationItem> _methods;
        private readonly List<MemberDeclarationItem> _operators;
        private readonly List<MemberDeclarationItem> _interfaces;
        private readonly List<MemberDeclarationItem> _events;

        protected TypeDeclarationSyntax _declaration;

        #endregion //Member Variables

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="TypeDefinition"/> class.
        /// </summary>
        /// <param name="declaration">The syntax node the represents the type</param>
        protected TypeDefinition(TypeDeclarationSyntax declaration)
        {
            _declaration = declaration;

            _constructors = new List<MemberDeclarationItem>();
            _fields = new List<MemberDeclarationItem>();
            _properties = new List<MemberDeclarationItem>();
            _methods = new List<MemberDeclarationItem>();
            _operators = new List<MemberDeclarationItem>();
            _interfaces = new List<MemberDeclarationItem>();
            _events = new List<MemberDeclarationItem>();
        }

        #endregion //Constructor

        #region Base class overrides

        #region AddAttributeLists

        /// <summary>
        /// Adds attributes to the type.
        /// </summary>
        /// <param name="attributes">The attributes to add.</param>
        public abstract void AddAttributeLists(params AttributeListSyntax[] attributes);

        #endregion //AddAttributeLists

        #region AddBaseType

        /// <summary>
        /// Adds <see cref="BaseTypeSyntax"/> nodes representing the types from which the type inherits.
        /// </summary>
        /// <param name="baseType">The <see cref="BaseTypeSyntax"/> to add to the base type list.</param>
        public abstract void AddBaseType(BaseTypeSyntax baseType);

        #endregion //AddBaseType

        #region CreateType

        /// <summary>
        /// Creates the actual type with all the pertinent members.
        /// </summary>
        /// <param name="includeMemberRegions"><c>True</c> to include the regions for properties, methods, etc</param>
        /// <returns>The type syntax node.</returns>
        public abstract TypeDeclarationSyntax CreateType(bool includeMemberRegions = true);

        #endregion //CreateType

        #endregion //Base class overrides

        #region Properties

        #region Public

        #region Constructors

        /// <summary>
        /// Gets a collection of all the constructors.
        /// </summary>
        public IList<MemberDeclarationItem> Constructors { get { return _constructors; } }

        #endregion //Constructors

        #region Declaration

        /// <summary>
        /// Gets the parent <see cref="TypeDeclarationSyntax"/> for the type.
        /// </summary>
        public TypeDeclarationSyntax Declaration { get { return _declaration; } }

        #endregion //Declaration

        #region Events

        /// <summary>
        /// Gets a collection of all the events.
        /// </summary>
        public IList<MemberDeclarationItem> Events { get { return _events; } }

        #endregion //Events

        #region Fields

        /// <summary>
        /// Gets a collection of all the fields.
        /// </summary>
        public IList<MemberDeclarationItem> Fields { get { return _fields; } }

        #endregion //Fields

        #region HasStructuredTriviaForType

        /// <summary>
        /// Gets whether <see cref="Declaration"/> has structured syntax trivia which is used for leading trivia.
        /// </summary>
        public bool HasStructuredTriviaForType { get { return _declaration.HasStructuredTrivia; } }

        #endregion //HasStructuredTriviaForType

        #region Interfaces

        /// <summary>
        /// Gets a collection of all the interface implementations.
        /// </summary>
        public IList<MemberDeclarationItem> Interfaces { get { return _interfaces; } }

        #endregion //Interfaces

        #region Methods

        /// <summary>
        /// Gets a collection of all the methods.
        /// </summary>
        public IList<MemberDeclarationItem> Methods { get { return _methods; } }

        #endregion //Methods

        #region Operators

        /// <summary>
        /// Gets a collection of all the operators.
        /// </summary>
        public IList<MemberDeclarationItem> Operators { get { return _operators; } }

        #endregion //Operators

        #region Properties

        /// <summary>
        /// Gets a collection of all the properties.
        /// </summary>
        public IList<MemberDeclarationItem> Properties { get { return _properties; } }

        #endregion //Properties

        #endregion //Public

        #endregion //Properties

        #region Methods

        #region Protected

        #region AddMembers

        /// <summary>
        /// Adds the specified member items to a list of member to be added to a syntax node.
        /// </summary>
        /// <param name="members">The list to which to add.</param>
        /// <param name="items">The items to add.</param>
        /// <param name="itemsLabel">The group label.</param>
        /// <param name="labelEachItem"><c>True</c> to label each item with the <see cref="MemberDeclarationItem.Name"/>.</param>
        /// <param name="addLeadingSpaceIfNeeded"><c>True</c> to 'reset' leading and trailing trivia to get the layout right.</param>
        protected static void AddMembers(List<MemberDeclarationSyntax> members, IList<MemberDeclarationItem> items, string itemsLabel, bool labelEachItem, bool addLeadingSpaceIfNeeded)
        {
            // Null and empty lists both add nothing, so neither a group region nor spacing is
            // emitted for them.
            if (items != null && items.Count > 0)
            {
                // Remembers where this group starts in the shared list so the group region and the
                // spacing can be applied to its first node afterwards.
                int start = members.Count;
                // Three states: null means no item with members has been seen yet, true means the
                // first such item was labelled, and false means it was not. Only the first item
                // with members sets it, and later items never change it.
                bool? hasAnyLabeledItems = null;

                foreach (var item in items)
                {
                    // Items without members are skipped entirely, so they never get a label region
                    // and never affect hasAnyLabeledItems.
                    if (item.Members.Count > 0)
                    {
                        // An item is wrapped in its own region only when per-item labelling is
                        // requested and it has a name.
                        bool itemHasLabel = labelEachItem && !string.IsNullOrEmpty(item.Name);

                        int index = 0;
                        int count = item.Members.Count;
                        // For a single-member item, max is 0, so that one member gets both the
                        // open and the close region.
                        int max = count - 1;
                        while (index <= max)
                        {
                            var member = item.Members[index];

                            if (itemHasLabel)
                            {
                                if (index == 0)
                                {
                                    // Only the very first labelled item gets an extra blank line
                                    // in front of its region. Later labelled items are already
                                    // separated by the blank line added after the previous region
                                    // closes.
                                    bool isFirstLabeledItem = !hasAnyLabeledItems.HasValue;
                                    hasAnyLabeledItems = hasAnyLabeledItems.HasValue ? hasAnyLabeledItems.GetValueOrDefault() : true;

                                    member = member.AddOpenRegion(item.Name);
                                    if (isFirstLabeledItem)
                                        member = member.InsertLeadingTrivia(SyntaxFactory.CarriageReturnLineFeed);
                                }

                                if (index == max)
                                    member = member.AddCloseRegion(item.Name).AddTrailingTrivia(SyntaxFactory.CarriageReturnLineFeed);
                            }

                            members.Add(member);
                            index++;
                        }

                        // Records false only if the first item with members was not labelled, so
                        // the group-level blank line below depends on the first item alone.
                        hasAnyLabeledItems = hasAnyLabeledItems.HasValue ? hasAnyLabeledItems.GetValueOrDefault() : false;
                    }
                }

                // The group region is added only when this call actually appended nodes. Otherwise
                // it could wrap a member that belongs to an earlier group.
                if (members.Count > start)
                {
                    if (!string.IsNullOrEmpty(itemsLabel))
                    {
                        // Add a leading trivia unless starting item already has one
                        if (hasAnyLabeledItems.HasValue && hasAnyLabeledItems == true)
                            members[start] = members[start].InsertLeadingTrivia(SyntaxFactory.CarriageReturnLineFeed);

                        // The group region is added after the per-item regions, so the group's
                        // #region comes before the first item's #region and its #endregion comes
                        // after the last item's #endregion, keeping them properly nested.
                        members[start] = members[start].AddOpenRegion(itemsLabel);

                        // Uses the end of the shared list, which is the last node appended by this
                        // call.
                        members[members.Count - 1] = members.Last().AddCloseRegion(itemsLabel);
                    }

                    // The non-short-circuit & is harmless because both operands are plain bools.
                    // The blank line is added only when an earlier group exists, so the first
                    // group in a type never gets stray spacing in front of it.
                    if (start > 0 & addLeadingSpaceIfNeeded)
                    {
                        int previous = start - 1;
                        members[previous] = members[previous].AddTrailingTrivia(SyntaxFactory.CarriageReturnLineFeed);
                    }
                }
            }
        }
        #endregion //AddMembers

        #region GetAllMemberDeclarations
        /// <summary>
        /// Returns all the <see cref="MemberDeclarationSyntax"/> nodes representing the members of the type.
        /// </summary>
        /// <param name="includeMemberRegions"><c>True</c> to include the regions for properties, methods, etc</param>
        /// <returns>An array of syntax nodes.</returns>
        protected MemberDeclarationSyntax[] GetAllMemberDeclarations(bool includeMemberRegions)
        {
            var nodes = new List<MemberDeclarationSyntax>();

            // This order sets the layout of the generated type. Fields and constructors are never
            // labelled per item, whatever includeMemberRegions is.
            AddMembers(nodes, this.Fields, "Member Variables", false, true);
            AddMembers(nodes, this.Constructors, "Constructor", false, true);
            AddMembers(nodes, this.Operators, "Operators", includeMemberRegions, true);
            AddMembers(nodes, this.Properties, "Properties", includeMemberRegions, true);
            AddMembers(nodes, this.Methods, "Methods", includeMemberRegions, true);
            AddMembers(nodes, this.Events, "Events", includeMemberRegions, true);
            AddMembers(nodes, this.Interfaces, "Interfaces", includeMemberRegions, true);

            return nodes.ToArray();
        }
        #endregion //GetAllMemberDeclarations
        #endregion //Protected

        #endregion //Methods

        #region Internal
        /// <summary>
        /// Sorting is in place and changes the order in which GetAllMemberDeclarations emits
        /// members inside each group, so it should run before CreateType.
        /// </summary>
        internal void SortMembers(IComparer<MemberDeclarationItem> comparer)
        {
            _constructors.Sort(comparer);
            _fields.Sort(comparer);
            _operators.Sort(comparer);
            _properties.Sort(comparer);
            _methods.Sort(comparer);
            _events.Sort(comparer);
            _interfaces.Sort(comparer);
        }
        #endregion //Internal

        #region public

        #region WithLeadingTrivia
        /// <summary>
        /// Replaces the leading trivia of the type declaration with the specified trivia.
        /// </summary>
        public void WithLeadingTrivia(SyntaxTriviaList trivia)
        {
            // Roslyn nodes are immutable, so the stored declaration is replaced rather than
            // changed. The same holds for AddAttributeLists and AddBaseType in the derived
            // classes.
            _declaration = _declaration.WithLeadingTrivia(trivia);
        }
        #endregion //WithLeadingTrivia

        #endregion //public
    }

    /// <summary>
    /// Represents a C#/VB class definition.
    /// </summary>
    public class ClassDefinition : TypeDefinition
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ClassDefinition"/> class.
        /// </summary>
        /// <param name="declaration">The syntax node the represents the type</param>
        public ClassDefinition(ClassDeclarationSyntax declaration)
            : base(declaration)
        {
        }

        #region AddAttributeLists

        /// <summary>
        /// The cast holds because the constructor only accepts a ClassDeclarationSyntax and every
        /// later replacement keeps the same node kind.
        /// </summary>
        public override void AddAttributeLists(params AttributeListSyntax[] attributes)
        {
            this._declaration = ((ClassDeclarationSyntax)_declaration).AddAttributeLists(attributes);
        }

        #endregion //AddAttributeLists

        #region AddBaseType

        public override void AddBaseType(BaseTypeSyntax baseType)
        {
            this._declaration = ((ClassDeclarationSyntax)_declaration).AddBaseListTypes(baseType);
        }

        #endregion //AddBaseType

        #region CreateType

        public override TypeDeclarationSyntax CreateType(bool includeMemberRegions = true)
        {
            var type = (ClassDeclarationSyntax)_declaration;
            var nodes = base.GetAllMemberDeclarations(includeMemberRegions);
            // The stored declaration is left unchanged, so each call builds a fresh type from the
            // current member lists.
            return type.AddMembers(nodes);
        }

        #endregion //CreateType
    }

    /// <summary>
    /// Represents a C#/VB struct definition.
    /// </summary>
    public class StructDefinition : TypeDefinition
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="StructDefinition"/> class.
        /// </summary>
        /// <param name="declaration">The syntax node the represents the type</param>
        public StructDefinition(StructDeclarationSyntax declaration)
            : base(declaration)
        {
        }

        #region AddAttributeLists

        public override void AddAttributeLists(params AttributeListSyntax[] attributes)
        {
            this._declaration = ((StructDeclarationSyntax)_declaration).AddAttributeLists(attributes);
        }

        #endregion //AddAttributeLists

        #region AddBaseType

        public override void AddBaseType(BaseTypeSyntax baseType)
        {
            this._declaration = ((StructDeclarationSyntax)_declaration).AddBaseListTypes(baseType);
        }

        #endregion //AddBaseType

        #region CreateType

        public override TypeDeclarationSyntax CreateType(bool includeMemberRegions = true)
        {
            var type = (StructDeclarationSyntax)_declaration;
            var nodes = base.GetAllMemberDeclarations(includeMemberRegions);
            return type.AddMembers(nodes);
        }

        #endregion //CreateType
    }

    /// <summary>
    /// Represents a C#/VB interface definition.
    /// </summary>
    public class InterfaceDefinition : TypeDefinition
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="InterfaceDefinition"/> class.
        /// </summary>
        /// <param name="declaration">The syntax node the represents the type</param>
        public InterfaceDefinition(InterfaceDeclarationSyntax declaration)
            : base(declaration)
        {
        }

        #region AddAttributeLists

        public override void AddAttributeLists(params AttributeListSyntax[] attributes)
        {
            this._declaration = ((InterfaceDeclarationSyntax)_declaration).AddAttributeLists(attributes);
        }

        #endregion //AddAttributeLists

        #region AddBaseType

        public override void AddBaseType(BaseTypeSyntax baseType)
        {
            this._declaration = ((InterfaceDeclarationSyntax)_declaration).AddBaseListTypes(baseType);
        }

        #endregion //AddBaseType

        #region CreateType

        public override TypeDeclarationSyntax CreateType(bool includeMemberRegions = true)
        {
            var type = (InterfaceDeclarationSyntax)_declaration;
            var nodes = base.GetAllMemberDeclarations(includeMemberRegions);
            return type.AddMembers(nodes);
        }

        #endregion //CreateType
    }
}
