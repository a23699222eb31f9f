/*
 * Generic contract that checks an instance and returns a ValidationResult.
 */
namespace PELTENOR.DocComposer.UI;


public interface IValidator<T>
{
    ValidationResult Validate(T instance);
}
