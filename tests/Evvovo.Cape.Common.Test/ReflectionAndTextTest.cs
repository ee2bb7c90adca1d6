/*
 * Declares test types whose attributes drive formatting, then checks TypeRef resolution, equality
 * and caching, type checks against open generics, calling-method lookup, and attribute-based
 * ToString output. Person maps the keys N and A to its properties and has a default pattern plus
 * an 'S' pattern, while Tagged sends its formatting to UpperFormatter.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using Evvovo.Cape.Common.Reflection;
using Evvovo.Cape.Common.Text;
using Xunit;

namespace Evvovo.Cape.Common.Test
{
    /// <summary>
    /// The default pattern gives "Ann (42)" for Name "Ann" and Age 42.
    /// </summary>
    [StandardFormat("N (A)")]
    [StandardFormat('S', "N")]
    public class Person : FormattableBase
    {
        [FormatKey('N')]
        public string Name { get; set; }

        [FormatKey('A')]
        public int Age { get; set; }
    }

    public sealed class UpperFormatter : CustomFormatterBase<Tagged>
    {
        /// <summary>
        /// The format string is ignored, and the result is always the tag in upper case.
        /// </summary>
        protected override string FormatImpl(string format, Tagged arg, IFormatProvider formatProvider)
        {
            return arg.Tag.ToUpperInvariant();
        }
    }

    [Formatter(typeof(UpperFormatter))]
    public class Tagged : FormattableBase
    {
        public string Tag { get; set; }
    }

    public class ReflectionAndTextTest
    {
        [Fact]
        public void TypeRefCreatesAndCachesInstances()
        {
            var typeRef = TypeRef.ForType(typeof(List<int>));
            Assert.Same(typeof(List<int>), typeRef.GetReferencedType());
            // Equality ignores the case of the assembly name.
            Assert.Equal(new TypeRef(typeRef.AssemblyName.ToUpperInvariant(), typeRef.TypeName), typeRef);
            // With a null assembly name, the type is found either in the given assembly or with no
            // argument.
            var local = new TypeRef(null, typeof(Person).FullName);
            Assert.IsType<Person>(local.CreateInstance(typeof(Person).Assembly));
            Assert.IsType<Person>(local.CreateInstance());
            // An unknown type name returns null instead of throwing.
            Assert.Null(new TypeRef(null, "No.Such.Type").GetReferencedType(typeof(Person).Assembly));

            var cache = new TypeRefInstanceCache<Person>(typeof(Person).Assembly);
            // Repeated lookups of one TypeRef return the same instance.
            Assert.Same(cache[local], cache[local]);
            // Tagged resolves but is not a Person, so the cache throws InvalidCastException.
            Assert.Throws<InvalidCastException>(() => new TypeRefInstanceCache<Person>()[new TypeRef(null, typeof(Tagged).FullName)]);
        }

        [Fact]
        public void TypeRefsEqualButForCaseHashAlike()
        {
            var typeRef = TypeRef.ForType(typeof(List<int>));
            // Both names differ only in case, so the hashes match and the set keeps one entry.
            var set = new HashSet<TypeRef> { typeRef, new TypeRef(typeRef.AssemblyName.ToUpperInvariant(), typeRef.TypeName.ToLowerInvariant()) };
            Assert.Single(set);
        }

        [Fact]
        public void TypeExtensionsAndReflectionUtils()
        {
            // IsOfType accepts open generic definitions, whether the match is an implemented
            // interface or the type itself.
            Assert.True(typeof(List<int>).IsOfType(typeof(IEnumerable<>)));
            Assert.True(typeof(IEnumerable<int>).IsOfType(typeof(IEnumerable<>)));
            Assert.True(typeof(SortedList<int, int>).IsOfType(typeof(SortedList<,>)));
            Assert.False(typeof(List<int>).IsOfType(typeof(Dictionary<,>)));
            Assert.True(typeof(string).IsOfType(typeof(IComparable)));
            Assert.Equal("Person", ReflectionUtils.GetAssemblyRelativeName(typeof(Person)));
            Assert.Equal(typeof(string).FullName, ReflectionUtils.GetAssemblyRelativeName(typeof(string)));
            Assert.Equal(nameof(TypeExtensionsAndReflectionUtils), Caller().Name);
        }

        /// <summary>
        /// NoInlining keeps Caller as a frame of its own, so the method one frame up is the test.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static System.Reflection.MethodBase Caller()
        {
            return ReflectionUtils.GetCallingMethod();
        }

        [Fact]
        public void AttributesDriveFormatting()
        {
            var person = new Person { Name = "Ann", Age = 42 };
            Assert.Equal("Ann (42)", person.ToString());
            Assert.Equal("Ann", person.ToString("S"));
            // The backslash makes the first N literal, and the second N is replaced with the name.
            Assert.Equal("N=Ann", person.ToString("\\N=N"));
            Assert.Equal("HI", new Tagged { Tag = "hi" }.ToString());
            Assert.Same(DefaultFormatter.Instance, Formatters.GetInstance(typeof(object)));
            // de-DE uses a comma as the decimal separator.
            Assert.Equal("1,5", DefaultFormatter.Instance.Format("0.0", 1.5, CultureInfo.GetCultureInfo("de-DE")));
            Assert.Throws<ArgumentException>(() => new FormatterAttribute(typeof(string)));
            // '-' is not accepted as a format key.
            Assert.Throws<ArgumentException>(() => new StandardFormatAttribute('-', "x"));
            // A null item becomes empty text between the separators.
            Assert.Equal("a;;2", new StringBuilder().AppendJoined(new object[] { "a", null, 2 }, ';').ToString());
        }
    }
}
