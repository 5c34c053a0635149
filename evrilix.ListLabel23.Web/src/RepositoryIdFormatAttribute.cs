using System.ComponentModel.DataAnnotations;
using evrilix.ListLabel23.Repository;

namespace evrilix.ListLabel23.Web
{
  /// <summary>
  /// Provides a custom ValidationAttribute to test for valid repository item IDs (like GUIDs).
  /// </summary>
  public class RepositoryIdFormatAttribute : ValidationAttribute
  {
    /// <summary>
    /// Tests whether the <paramref name="value"/> is valid.
    /// </summary>
    /// <param name="value">The value to test.</param>
    /// <param name="validationContext">No context here.</param>
    /// <returns>The result of the validation or <see cref="ValidationResult.Success"/> if <paramref name="value"/> is <c>null</c>.</returns>
    /// <remarks>If passed an empty string <see cref="ValidationResult.Success"/> is returned as well.</remarks>
    protected override ValidationResult IsValid(object value, ValidationContext validationContext)
    {
      if (value == null) {
        return ValidationResult.Success;
      }

      if (RepositoryItem.IsValidItemId(value.ToString())) {
        return ValidationResult.Success;
      }
      else {
        return new ValidationResult("The value is not a valid repository item ID.");
      }
    }
  }
}
