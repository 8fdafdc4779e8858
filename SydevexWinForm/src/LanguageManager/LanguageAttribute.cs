/*
 * Tags a class or method with a culture name code, which MethodSupportsLanguage compares with the
 * manager's culture name.
 */
namespace Sydevex.WinForm.LanguageManager {
    using System;

    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method)]
    public class LanguageAttribute : Attribute {
        public string NameCode { get; }

        public LanguageAttribute(string nameCode) {
            this.NameCode = nameCode;
        }
    }
}
