/*
 * Lets callers ask an implementing form to close through one method.
 */
namespace AlmeDex
{
  public interface IKasseFormClosing
  {
    void CloseForm();
  }
}
