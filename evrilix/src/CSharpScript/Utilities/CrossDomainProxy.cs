/*
 * Declares two interfaces with no implementation here: one with two Invoke overloads and a host
 * initializer, one taking a list of string-keyed values.
 */
using System.Collections.Generic;

namespace evrilix.CSharpScript.Utilities
{
    public interface ICSharpDomainProxy
    {
        void Invoke(string mi);

        void InitializeHostApplications(string hostName, object dispatch, uint pid);

        void Invoke(InvokeDelegate invokeDelegate);
    }

    public interface ICSharpDomainFieldInitializerProxy {
        void InitializeFields(List<KeyValuePair<string, object>> fieldValues);
    }
}
