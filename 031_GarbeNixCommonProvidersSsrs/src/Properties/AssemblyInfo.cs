// The entity classes of Context\ are mapped through their EDM attributes, which Entity Framework reads only from
// an assembly that carries EdmSchemaAttribute.
[assembly: System.Data.Objects.DataClasses.EdmSchema]
