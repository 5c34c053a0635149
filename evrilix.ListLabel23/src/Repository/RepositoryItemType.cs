/*
 * Defines a closed set of repository item types, each wrapping its type string. The constructor is
 * private, so the static fields are the only instances and can be compared by reference. The
 * static methods convert between LlProject values, type strings and these instances, and classify
 * strings as project types by prefix.
 */
using System;
using System.Collections.Generic;

namespace evrilix.ListLabel23.Repository
{
    /// <summary>
    /// USED INTERNALLY. Not supported or documented.
    /// </summary>
    public sealed class RepositoryItemType
    {
        public static readonly RepositoryItemType Image = new RepositoryItemType("resource/image");
        public static readonly RepositoryItemType PDF = new RepositoryItemType("resource/pdf");
        public static readonly RepositoryItemType ProjectList = new RepositoryItemType("ll/project/lst");
        public static readonly RepositoryItemType ProjectCard = new RepositoryItemType("ll/project/crd");
        public static readonly RepositoryItemType ProjectLabel = new RepositoryItemType("ll/project/lbl");
        public static readonly RepositoryItemType ProjectIndex = new RepositoryItemType("ll/project/idx");
        public static readonly RepositoryItemType ProjectReverseSide = new RepositoryItemType("ll/project/gtc");
        public static readonly RepositoryItemType ProjectTableOfContents = new RepositoryItemType("ll/project/toc");
        public static readonly RepositoryItemType PrinterConfig = new RepositoryItemType("ll/printerconfig");
        public static readonly RepositoryItemType SketchImage = new RepositoryItemType("ll/sketch");
        public static readonly RepositoryItemType Shapefile = new RepositoryItemType("resource/shapefile");
        public static readonly RepositoryItemType ShapefileDatabase = new RepositoryItemType("resource/shapefile/database");

        /// <summary>
        /// Private, so callers can obtain instances only through the static fields or
        /// FromStringValue.
        /// </summary>
        RepositoryItemType(string type)
        {
            Value = type;
        }

        public string Value { get; private set; }

        public override string ToString() => Value;

        public static RepositoryItemType FromLlProject(LlProject project)
        {
            // Keeps only the low four bits, so flags set in higher bits do not prevent a match.
            switch (project & (LlProject)0x0F)
            {
                case LlProject.Card: return RepositoryItemType.ProjectCard;
                case LlProject.Label: return RepositoryItemType.ProjectLabel;
                case LlProject.List: return RepositoryItemType.ProjectList;
                case LlProject.Index: return RepositoryItemType.ProjectIndex;
                case LlProject.ReverseSide: return RepositoryItemType.ProjectReverseSide;
                case LlProject.TableOfContents: return RepositoryItemType.ProjectTableOfContents;
                // The message shows the unmasked value as the caller passed it.
                default: throw new ArgumentException("The value " + (int)project + " is not a recognized project type!");
            }
        }

        /// <summary>
        /// Reverses FromLlProject for project types only. The comparison is exact and
        /// case-sensitive, so non-project types such as "resource/image" throw.
        /// </summary>
        public static LlProject ToLlProject(string itemType)
        {
            if(itemType == ProjectList.Value) return LlProject.List;
            if(itemType == ProjectCard.Value) return LlProject.Card;
            if(itemType == ProjectLabel.Value) return LlProject.Label;
            if(itemType == ProjectIndex.Value) return LlProject.Index;
            if(itemType == ProjectReverseSide.Value) return LlProject.ReverseSide;
            if(itemType == ProjectTableOfContents.Value) return LlProject.TableOfContents;

            throw new ArgumentException("The provided item type '" + itemType + "' is not a project type.");
        }


        /// <summary>
        /// Matches exactly and case-sensitively, returning the shared instance. Unknown strings
        /// throw, and so does null, which falls through to default.
        /// </summary>
        public static RepositoryItemType FromStringValue(string typeValue)
        {
            switch(typeValue)
            {
                case "resource/image": return RepositoryItemType.Image;
                case "resource/pdf": return RepositoryItemType.PDF;
                case "ll/project/lst": return RepositoryItemType.ProjectList;
                case "ll/project/crd": return RepositoryItemType.ProjectCard;
                case "ll/project/lbl": return RepositoryItemType.ProjectLabel;
                case "ll/project/idx": return RepositoryItemType.ProjectIndex;
                case "ll/project/gtc": return RepositoryItemType.ProjectReverseSide;
                case "ll/project/toc": return RepositoryItemType.ProjectTableOfContents;
                case "ll/printerconfig": return RepositoryItemType.PrinterConfig;
                case "ll/sketch": return RepositoryItemType.SketchImage;
                case "resource/shapefile": return RepositoryItemType.Shapefile;
                case "resource/shapefile/database": return RepositoryItemType.ShapefileDatabase;

                default: throw new ArgumentException(string.Format("'{0}' is not a valid repository item type.", typeValue));
            }
        }

        /// <summary>
        /// Checks whether the given item type designates a List &amp; Label project
        /// </summary>
        /// <param name="typeValue">Value to check</param>
        /// <param name="allowSpecialProjectTypes">Include special project types (Label, Cross-tab, TOC, GTC)</param>
        public static bool IsProjectType(string typeValue, bool allowSpecialProjectTypes = true)
        {
            if(typeValue == null) throw new ArgumentNullException("typeValue");

            if(allowSpecialProjectTypes)
            {
                // Any string starting with "ll/project" counts, for example "ll/project/toc";
                // "ll/printerconfig" does not.
                return typeValue.StartsWith("ll/project");
            }
            else
            {
                // Excludes only the "toc", "gtc" and "idx" endings, so "ll/project/lst",
                // "ll/project/crd" and "ll/project/lbl" return true while "ll/project/idx" returns
                // false.
                return typeValue.StartsWith("ll/project") &&
                    !typeValue.EndsWith("toc") &&
                    !typeValue.EndsWith("gtc") &&
                    !typeValue.EndsWith("idx");
            }
        }

        
        /// <summary>
        /// Checks whether the given item type designates a List &amp; Label project
        /// </summary>
        /// <param name="typeValue">Value to check</param>
        /// <param name="allowSpecialProjectTypes">Include special project types (Label, Cross-tab, TOC, GTC)</param>
        public static bool IsProjectType(RepositoryItemType typeValue, bool allowSpecialProjectTypes = true)
        {
            // Delegates to the string overload with the instance's Value, so both overloads give
            // the same result.
            if(typeValue == null) throw new ArgumentNullException("typeValue");

            return IsProjectType(typeValue.Value, allowSpecialProjectTypes);
        }
    }
}
