/*
 * Chooses the comparer for a pair of ObjectProps according to the base wrapper's kind. The kinds
 * are string-like values, ordered lists, unordered collections, and customization objects whose
 * properties are walked recursively. Both wrappers must have exactly the same runtime type.
 */
using Autodesk.AutoCAD.ADMigrator;
using Autodesk.AutoCAD.Customization;
using System;
namespace Autodesk.AutoCAD.ADMigrator
{
  public class CompareObjectGenerator
  {
    public static ICompare GetCompareObject(ObjectProps baseProps, ObjectProps refProps)
    {
      // Compares exact runtime types, so for example a StringLikeProperty paired with a
      // ListProperty throws before any comparer is built.
      if (baseProps.GetType() != refProps.GetType())
      {
        throw new InvalidProgramException("Use same properties to compare!");
      }
      if (baseProps is StringLikeProperty)
      {
        StringLikeProperty baseStringLike = baseProps as StringLikeProperty;
        StringLikeProperty refStringLike = refProps as StringLikeProperty;
        return new StringLikeCompare(baseStringLike, refStringLike);
      }
      else if (baseProps is ListProperty)
      {
        ListProperty baseList = baseProps as ListProperty;
        ListProperty refList = refProps as ListProperty;
        return new ListObjectsCompare(baseList, refList);
      }
      else if (baseProps is CollectionProperty)
      {
        CollectionProperty baseArray = baseProps as CollectionProperty;
        CollectionProperty refArray = refProps as CollectionProperty;
        return new CollectionObjectsCompare(baseArray, refArray);
      }
      else
      {
        CustomizationProperty baseCustomization = baseProps as CustomizationProperty;
        CustomizationProperty refCustomization = refProps as CustomizationProperty;
        // After the type check, both casts either succeed or both give null, so this throws for
        // any other ObjectProps subtype.
        if (baseCustomization != null || refCustomization != null)
        {
          return new CustomizationCompare(baseCustomization, refCustomization);
        }
        throw new InvalidProgramException("Not Customization Property!");
      }
    }

  }
}
