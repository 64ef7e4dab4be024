// Stand-in for Ookii.CommandLine (the command-line parser of the study-task program):
// CommandLineParser(Type), Parse(string[]) and WriteUsage(TextWriter, int), with the
// CommandLineArgument and MultiValueSeparator attributes and CommandLineArgumentException.
// Each public property marked [CommandLineArgument] is a named argument: "-Name value",
// "-Name:value", "/Name value" or "/Name:value", names compared without regard to case.
// A bool property is a switch ("-Name", or "-Name:false"); an array property takes one
// value per occurrence, each split at its MultiValueSeparator.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;

namespace Ookii.CommandLine
{
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class CommandLineArgumentAttribute : Attribute
    {
        /// <summary>The value an argument takes when the command line leaves it out.</summary>
        public object DefaultValue { get; set; }

        /// <summary>The value's name in the usage text (the type name when not given).</summary>
        public string ValueDescription { get; set; }
    }

    [AttributeUsage(AttributeTargets.Property)]
    public sealed class MultiValueSeparatorAttribute : Attribute
    {
        public MultiValueSeparatorAttribute(string separator)
        {
            Separator = separator;
        }

        public string Separator { get; private set; }
    }

    /// <summary>A command line that does not fit the arguments: unknown name, missing or bad value, repeated argument.</summary>
    public class CommandLineArgumentException : Exception
    {
        /// <summary>
        /// Only a message and inner exception are kept; Ookii.CommandLine's exception also carries
        /// the argument name and an error category.
        /// </summary>
        public CommandLineArgumentException(string message) : base(message)
        {
        }

        public CommandLineArgumentException(string message, Exception inner) : base(message, inner)
        {
        }
    }

    public class CommandLineParser
    {
        private static readonly char[] Prefixes = { '-', '/' };

        private readonly Type _argumentsType;
        private readonly List<Argument> _arguments;

        public CommandLineParser(Type argumentsType)
        {
            if (argumentsType == null) throw new ArgumentNullException("argumentsType");
            _argumentsType = argumentsType;
            _arguments = argumentsType.GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .Where(p => p.CanWrite && p.IsDefined(typeof(CommandLineArgumentAttribute), true))
                .Select(p => new Argument(p))
                .ToList();
        }

        /// <summary>A new instance of the arguments type with the values of the command line set.</summary>
        public object Parse(string[] args)
        {
            if (args == null) throw new ArgumentNullException("args");
            var result = Activator.CreateInstance(_argumentsType, true);
            var given = new Dictionary<Argument, List<string>>();

            for (int i = 0; i < args.Length; i++)
            {
                var token = args[i];
                // Every token must begin with '-' or '/'; this stub has no positional arguments,
                // whereas Ookii.CommandLine can bind unprefixed values by position.
                if (token.Length < 2 || Array.IndexOf(Prefixes, token[0]) < 0)
                    throw new CommandLineArgumentException(string.Format("Unexpected argument '{0}'", token));

                var body = token.Substring(1);
                string value = null;
                var colon = body.IndexOf(':');
                if (colon >= 0)
                {
                    value = body.Substring(colon + 1);
                    body = body.Substring(0, colon);
                }

                var argument = _arguments.FirstOrDefault(a => string.Equals(a.Name, body, StringComparison.OrdinalIgnoreCase));
                if (argument == null)
                    throw new CommandLineArgumentException(string.Format("Unknown argument name '{0}'", body));

                if (value == null)
                {
                    if (argument.IsSwitch)
                    {
                        value = "true";
                    }
                    else
                    {
                        if (i + 1 >= args.Length)
                            throw new CommandLineArgumentException(string.Format("No value was supplied for the argument '{0}'", argument.Name));
                        value = args[++i];
                    }
                }

                List<string> values;
                if (!given.TryGetValue(argument, out values))
                {
                    values = new List<string>();
                    given.Add(argument, values);
                }
                else if (!argument.IsMultiValue)
                {
                    throw new CommandLineArgumentException(string.Format("The argument '{0}' was supplied more than once", argument.Name));
                }
                values.Add(value);
            }

            foreach (var argument in _arguments)
            {
                List<string> values;
                if (given.TryGetValue(argument, out values))
                    argument.Property.SetValue(result, argument.Convert(values), null);
                else if (argument.Attribute.DefaultValue != null)
                    argument.Property.SetValue(result, argument.ConvertDefault(), null);
            }
            return result;
        }

        /// <summary>The usage text: a syntax line, then each argument with its description, wrapped at maximumLineLength.</summary>
        public void WriteUsage(TextWriter writer, int maximumLineLength)
        {
            if (writer == null) throw new ArgumentNullException("writer");
            var entry = Assembly.GetEntryAssembly();
            var program = entry == null ? _argumentsType.Name : Path.GetFileName(entry.Location);

            var syntax = new[] { "Usage: " + program }.Concat(_arguments.Select(a => "[" + a.Syntax + "]"));
            WriteWrapped(writer, syntax, "    ", maximumLineLength, string.Empty);
            writer.WriteLine();

            foreach (var a in _arguments.Where(a => !string.IsNullOrEmpty(a.Description)))
            {
                writer.WriteLine("    " + a.Syntax);
                WriteWrapped(writer, a.Description.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries), "        ", maximumLineLength, "        ");
                writer.WriteLine();
            }
        }

        /// <summary>Writes the pieces separated by spaces, starting a new line before a piece that would pass the maximum.</summary>
        private static void WriteWrapped(TextWriter writer, IEnumerable<string> pieces, string indent, int maximumLineLength, string firstIndent)
        {
            var line = new StringBuilder(firstIndent);
            var lineHasWord = false;
            foreach (var word in pieces)
            {
                if (lineHasWord && maximumLineLength > 0 && line.Length + 1 + word.Length > maximumLineLength)
                {
                    writer.WriteLine(line.ToString());
                    line.Clear().Append(indent);
                    lineHasWord = false;
                }
                if (lineHasWord) line.Append(' ');
                line.Append(word);
                lineHasWord = true;
            }
            writer.WriteLine(line.ToString());
        }

        private class Argument
        {
            public Argument(PropertyInfo property)
            {
                Property = property;
                Attribute = (CommandLineArgumentAttribute)property.GetCustomAttributes(typeof(CommandLineArgumentAttribute), true)[0];
                var separator = (MultiValueSeparatorAttribute)property.GetCustomAttributes(typeof(MultiValueSeparatorAttribute), true).FirstOrDefault();
                Separator = separator == null ? null : separator.Separator;
                var description = (DescriptionAttribute)property.GetCustomAttributes(typeof(DescriptionAttribute), true).FirstOrDefault();
                Description = description == null ? null : description.Description;
                ElementType = property.PropertyType.IsArray ? property.PropertyType.GetElementType() : property.PropertyType;
            }

            public PropertyInfo Property { get; private set; }
            public CommandLineArgumentAttribute Attribute { get; private set; }
            public string Separator { get; private set; }
            public string Description { get; private set; }
            public Type ElementType { get; private set; }

            /// <summary>
            /// The name is always the property's own, unlike Ookii.CommandLine, whose attribute
            /// constructor can give the argument another name.
            /// </summary>
            public string Name { get { return Property.Name; } }
            public bool IsMultiValue { get { return Property.PropertyType.IsArray; } }
            public bool IsSwitch { get { return Property.PropertyType == typeof(bool); } }

            public string Syntax
            {
                get
                {
                    if (IsSwitch) return "-" + Name;
                    var valueName = Attribute.ValueDescription ?? ElementType.Name;
                    return "-" + Name + " <" + valueName + ">" + (IsMultiValue ? "..." : string.Empty);
                }
            }

            public object Convert(List<string> values)
            {
                if (!IsMultiValue) return ConvertOne(values[0]);
                var items = values
                    .SelectMany(v => Separator == null ? new[] { v } : v.Split(new[] { Separator }, StringSplitOptions.None))
                    .Select(ConvertOne)
                    .ToList();
                var array = Array.CreateInstance(ElementType, items.Count);
                for (int i = 0; i < items.Count; i++) array.SetValue(items[i], i);
                return array;
            }

            public object ConvertDefault()
            {
                var value = Attribute.DefaultValue;
                if (Property.PropertyType.IsInstanceOfType(value)) return value;
                return value is string ? Convert(new List<string> { (string)value }) : System.Convert.ChangeType(value, Property.PropertyType, CultureInfo.InvariantCulture);
            }

            private object ConvertOne(string value)
            {
                try
                {
                    return TypeDescriptor.GetConverter(ElementType).ConvertFromInvariantString(ElementType == typeof(string) ? value : value.Trim());
                }
                catch (Exception ex)
                {
                    throw new CommandLineArgumentException(
                        string.Format("The value '{0}' is not valid for the argument '{1}'", value, Name), ex);
                }
            }
        }
    }
}
