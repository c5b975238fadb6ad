/*
 * Holds an in-memory model of XML schema parts. A common base carries name, namespace, qualified
 * name, form and source/input strings. Particles form a tree through parent, first-child and
 * next-sibling links and carry occurrence bounds. Substitution groups pair a head name with member
 * elements. Attribute declarations form a singly linked chain that a complex type owns. Child and
 * attribute appends walk to the end of their chain, so appends, counts and indexed lookups cost
 * time linear in the chain length.
 */
using System.Collections.Generic;
using System.Xml.Schema;
using System.Xml;

namespace InputCaching
{
  abstract internal class SchemaObject
  {
    private string sourceMapping;
    private string inputFile;
    /// <summary>
    /// Starts true and is cleared the first time ShouldWriteName returns true, so a name is
    /// reported only once per object.
    /// </summary>
    private bool isFirstMapped = true;

    protected SchemaObject()
    {

    }

    internal XmlQualifiedName QualifiedName
    {
      get { return this.qualifiedName; }
      set { this.qualifiedName = value; }
    }
    internal XmlSchemaForm Form
    {
      get { return this.form; }
      set { this.form = value; }
    }

    internal string Name
    {
      get { return this.xsdName; }
      set { this.xsdName = value; }

    }
    internal string Namespace
    {
      get { return this.xsdNamespace; }
      set { this.xsdNamespace = value; }
    }

    /// <summary>
    /// Only a null namespace counts as absent; an empty string still yields true.
    /// </summary>
    internal bool HasNamespace
    {
      get
      {
        if (this.xsdNamespace == null)
        {
          return false;
        }
        else
        {
          return true;
        }
      }
    }

    /// <summary>
    /// Reading this getter changes state: it returns true at most once, and only when Name is
    /// non-null. A read while Name is null returns false and leaves the flag set. For example, with
    /// Name null a read gives false; after setting Name, the next read gives true and every later
    /// read gives false.
    /// </summary>
    internal bool ShouldWriteName
    {
      get
      {
        if (this.xsdName != null && this.isFirstMapped)
        {
          this.isFirstMapped = false; return true;
        }
        return false;
      }
    }

    public string SourceMapping
    {
      get { return this.sourceMapping; }
      set { this.sourceMapping = value; }

    }

    public string Input
    {
      get { return this.inputFile; }
      set { this.inputFile = value; }
    }

    private string xsdName;
    private string xsdNamespace;
    private XmlQualifiedName qualifiedName;
    private XmlSchemaForm form;


  }

  internal class Particle : SchemaObject
  {
    private decimal minOccurs;
    /// <summary>
    /// Defaults give one required occurrence: maxOccurs starts at 1 and minOccurs at the decimal
    /// default of 0.
    /// </summary>
    private decimal maxOccurs = System.Decimal.One;
    private bool isChoice;
    private Particle parent;
    private Particle sibling;
    private Particle firstChild;
    public Particle()
    {
      this.IsChoice = false;
    }

    internal decimal MinOccurs
    {
      get { return this.minOccurs; }
      set { this.minOccurs = value; }
    }

    internal decimal MaxOccurs
    {
      get { return this.maxOccurs; }
      set { this.maxOccurs = value; }
    }

    internal bool IsChoice
    {
      get { return this.isChoice; }
      set { this.isChoice = value; }
    }
    internal Particle Parent
    {
      get { return this.parent; }
      set { this.parent = value; }
    }
    internal Particle Sibling
    {
      get { return this.sibling; }
      set { this.sibling = value; }
    }

    internal Particle FirstChild
    {
      get { return this.firstChild; }
      set { this.firstChild = value; }

    }

    /// <summary>
    /// Counts by walking the sibling chain from firstChild, so the cost grows with the number of
    /// children.
    /// </summary>
    internal int ChildCount
    {
      get
      {
        int count = 0;
        for (Particle current = this.firstChild; current != null; current = current.Sibling)
          count++;

        return (count);
      }
    }

    /// <summary>
    /// Sets the parent, then links p after the current last child; p's own Sibling link is left as
    /// it is.
    /// </summary>
    internal void AddChild(Particle p)
    {
      p.Parent = this;
      if (this.firstChild == null)
        this.firstChild = p;
      else
      {
        Particle last = null;
        for (Particle current = this.firstChild; current != null; current = current.Sibling)
          last = current;
        last.Sibling = p;
      }
    }

    /// <summary>
    /// Zero-based walk along the sibling chain. With three children, i=2 returns the third child,
    /// while i=3 or any negative i returns null.
    /// </summary>
    internal Particle GetChild(int i)
    {
      int count = 0;
      for (Particle current = this.firstChild; current != null; current = current.Sibling)
      {
        if (count == i)
          return (current);
        count++;
      }
      return (null);
    }
  }
}

namespace InputCaching
{
  internal class SubstitutionGroup
  {
    public SubstitutionGroup()
    {
    }

    internal XmlQualifiedName Head
    {
      get { return this.head; }
      set { this.head = value; }
    }
    internal List<XmlSchemaElement> Members
    {
      get { return this.members; }
    }
    /// <summary>
    /// Created once and never replaced; callers add members through the Members getter.
    /// </summary>
    private readonly List<XmlSchemaElement> members = new List<XmlSchemaElement>();
    private XmlQualifiedName head;

  }
}

namespace InputCaching
{
  internal class AttributeDeclaration : SchemaObject
  {
    private AttributeDeclaration next;
    private XmlSchemaUse use;

    internal XmlSchemaUse AttrUse
    {
      get { return this.use; }
      set { this.use = value; }
    }

    internal AttributeDeclaration NextAttribute
    {
      get { return this.next; }
      set { this.next = value; }
    }

    /// <summary>
    /// Copies the name and namespace into a new XmlQualifiedName, so the caller's instance is not
    /// stored.
    /// </summary>
    internal AttributeDeclaration(XmlQualifiedName qname)
    {
      this.QualifiedName
          = new XmlQualifiedName(qname.Name, qname.Namespace);
    }
  }
}

namespace InputCaching
{
  using System.Text;
  internal class ComplexType : Particle
  {
    private StringBuilder stringBuilder;
    private AttributeDeclaration firstAttribute;
    private bool isMixed;
    private bool isNillable;
    private bool nextFinalNanmeSpaceOnly = true;
    /// <summary>
    /// Starts as XmlQualifiedName.Empty rather than null, so RefName can be read without a null
    /// check.
    /// </summary>
    private XmlQualifiedName basetypeQualifiedName = System.Xml.XmlQualifiedName.Empty;

    internal ComplexType()
    {
      this.IsNillable = false;
      this.IsMixed = false;
    }

    internal ComplexType(XmlQualifiedName qname)
    {
      this.IsNillable = false;
      this.IsMixed = false;
      this.QualifiedName = new XmlQualifiedName(qname.Name, qname.Namespace);
    }

    internal StringBuilder ContentBuilder
    {
      get
      {
        // Creates the builder on first read; assigning null makes the next read create a fresh,
        // empty one.
        return this.stringBuilder ?? (this.stringBuilder = new StringBuilder());
      }
      set { this.stringBuilder = value; }
    }

    internal bool IsMixed
    {
      get { return this.isMixed; }
      set { this.isMixed = value; }
    }
    internal bool IsNillable
    {
      get { return this.isNillable; }
      set { this.isNillable = value; }
    }

    /// <summary>
    /// Appends after the last attribute, so the chain keeps insertion order.
    /// </summary>
    internal void AddAttribute(AttributeDeclaration a)
    {
      if (this.firstAttribute == null)
      {
        this.firstAttribute = a;
        return;
      }

      AttributeDeclaration current = this.firstAttribute;
      AttributeDeclaration prev = null;

      while (current != null)
      {
        prev = current;
        {
          current = current.NextAttribute;
        }
      }

      prev.NextAttribute = a;
    }

    internal XmlQualifiedName RefName
    {
      get { return this.basetypeQualifiedName; }
      set { this.basetypeQualifiedName = value; }
    }

    // Copy Type
    internal ComplexType CloneWithMaxOccurs(decimal maxOccurs)
    {
      // MemberwiseClone makes a shallow copy, so the clone shares the content builder, the
      // attribute chain and the qualified name with the source. Appending an attribute to a
      // non-empty shared chain therefore shows up on both objects. The tree links are cleared, so
      // the clone starts with no parent, sibling or children. The once-only name flag is copied in
      // whatever state it has.
      ComplexType target = (ComplexType)MemberwiseClone();
      target.MaxOccurs = maxOccurs;
      target.FirstChild = null;
      target.Parent = null;
      target.Sibling = null;
      return target;
    }

    /// <summary>
    /// Backed by a field that starts true.
    /// </summary>
    internal bool IsEnabled
    {
      get { return this.nextFinalNanmeSpaceOnly; }
      set { this.nextFinalNanmeSpaceOnly = value; }
    }
    internal AttributeDeclaration FirstAttribute
    {
      get { return this.firstAttribute; }
    }
  }
}
