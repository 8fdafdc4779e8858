/*
 * Declares an empty marker attribute whose only member is a parameterless constructor.
 */
using System;

namespace ElmeRo.Attributes
{
    public class CadCommandContainerAttribute : Attribute
    {
        public CadCommandContainerAttribute()
        {
        }
    }
}
