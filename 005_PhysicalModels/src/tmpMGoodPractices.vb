Option Explicit On
Option Strict On
'https://msdn.microsoft.com/en-us/library/ms229042(v=vs.110).aspx
''' <summary>
''' Members of a public module are shared and can be called unqualified from the PhysicalModels
''' namespace.
''' </summary>
Public Module tmpMGoodPractices
    ''' <summary>
    ''' This is a set of notes. Its only statements are a debugger break, two byte conversions and
    ''' two console calls, which print the same message twice in cyan.
    ''' </summary>
    Sub BunchOfRandomTips()
        ' Stops here when a debugger is attached. Without one, the .NET Framework asks whether to
        ' launch a debugger, so a run with nobody watching would wait on that prompt.
        Debugger.Break()
        ' 200 fits in a Byte, whose range is 0 to 255. Both conversions below throw
        ' OverflowException for values outside that range.
        Dim i As Integer = 200
        Dim b As Byte

        'Take advantage of using select instead of if else

        b = Convert.ToByte(i)

        'Use casting operators instead of Convert
        b = CByte(i)

        'Instead of using CInt function to convert from string
        '1. No culture-specific information
        '2. Use TryParse method


        'You must declare a manipulated object for it to be thread-safe
        ' without synchronization

        'Always specify comparison type

        'Don't confuse LCID with code pages or words indexes

        'Use string.format and not string concatenation (instead of +=)

        'Use builder class stringbuilder.append and not string concatenation

        'Grab path info for platform filesystem with
        'Switch  Methods
        'Combine                getparent
        'Getfileextension      
        'Getrootpath -> copylocal

        'Don't return arrays of modifiable state from property ()
        'Instead, wrap that array inside a collection class or expose the
        'state you need in a custom shape (e.g., name that you retrieve by index)

        'Make every field and method public/protected first
        'inheritance/recursion for collections, then protected internal
        'field annotations: // null,r,w

        'It lets you hide
        'implementations and prevent your programs from relying...

        'You should construct types with static  methods that can create types
        'instead of  using  constructors.
        '** It is more straightforward than using public constructors, particularly
        '** if you want the factory method to choose which type to make based on
        '** some property or attribute (...)
        '** Another advantage of factory methods over constructors is that
        '** it is possible to give the methods names that distinguish them
        '** from each other, making the intended behavior more obvious.

        'Don't create a weak class contract by exposing complex generics
        PrintFormattedMessage("Skipped some arguments", False, 0, ConsoleColor.Cyan)
        ' Prints the same as the call above. The named argument skips the two middle optionals,
        ' which keep their defaults of False and 0.
        PrintFormattedMessage("Skipped some arguments", textColor:=ConsoleColor.Cyan)


        'enum flags(...)
        '** if you dont explicitly set the values of the individual flags the compiler will assign the values 1,
        '** 2, 4, 8, ... to the members of the enum. And yet in this case, the first member of the enum,
        '** "Default", hasn't been assigned the value 1, so it gets assigned the value 0! This is usually fine
        '** for enums, but unlike regular enums, you almost always want to have a zero value defined in your
        '** flags enums. This zero value absolutly must represent the default (zero or off) state! If you don't
        '** define a zero state, then the odds are good that there will be some code somewhere that uses an
        '** uninitialized value of zero as the value for the default flag, and if that's not what you want, then
        '** the result will be a hard to find bug. I like to use the value "None" for this zero state (which was
        '** why I renamed "Default" to "None" in this example), but there are other options.



        'Avoid Abbreviations?

        'When defining language constrained parameters,
        'follow the design of BCL, constraining on the
        'highest supported type instead of an intermediate type

        'Generics provide for type safe programming,
        'so do not overload to limit a number of objects.

        'Don't overload functions with parameters that have a generic
        'constraint on them

        'only add overloads if there is a real scenario gain

        'A type produces them only as a convenience to the use of the type

        'Use the extensionattribute to flag classes with extension methods

        'Assign the maximum flexibility in terms  of introducing
        'new members and behavior into the type

        'Never use extension methods to change the signature
        'of an existing method of the type

        'Use singleton pattern but use an extension method
        'to give a meaningful name to the property

        'Do not promote actions to method, but instead contain those
        'within extension methods

        'Design features orthogonally.  This in turn implies a twist: 
        'avoiding unexpected interactions


        'ONLY use nested types for data structures and encapsulating
        'private and protected implementation details
        'especially those used only by the containing class

        'When the contained type is exposed publicly, it becomes top level

        'RARE: Use nesting to divide up a type when
        'only the parent class knows how to use the nested class
        'and the name of the nested classes gain in context

        'Avoid exposing types with four or more type parameters

        'Avoid nested types as return values

        'Obey the following guidelines when selecting names
        '         Use ranges for start and stop parameters
        '         For group parameters, use the plural form of noun(s)
        '         For parameters that provide additional information, don't care about
        '               order and can be represented as  flags, use [flags]
        '                         The pattern should be verb-noun, in that order

        'do not express key dependencies
        'You should alsways ask, whatr if these two abstractions are totally orthogonal.
        'At times, the proper solution is completely unrelated to the previous

        'for functional type abstractions, factor Input, output, division
        'successes and failures into distinct types

        'for logic based modules, express dependencies in terms
        'of abstractions absent implementation details

        'parent table defines architecture

        'structure, invariants, business logic, access control, concurrency
        'verification, metadata, lookup, last updated time, external ids,
        'detail

        'data entry conflicts require resolutation at the field, the object and
        'the entire publication, layer, tuple
        'resolutione are applied to the abstraction, after all detected conflicts
        'have been merged into the latter, and before any logic  associated
        'with it is applied

        'cache aside pattern

        'is-a and has-a

        'is a value or is structural state


        'You shoud name it SiteApplication not Mail for example
        'New Mail is bad, even for a new local variable

        'compose POCO types from POCO  types
        'user=1...n=attachments
        'group=1..n=attachments
        '** There's a relationship ("has an" relationship) between a User and a
        '** UserGroup instance. Our design would say that a User contains a reference to
        '** the group that he belongs to.

        'persistence-ignorant

        'min/max - high/low  not  startindex/LastIndex

    End Sub

    ''' <summary>
    ''' Prints msg timesToRepeat + 1 times in textColor. The default 0 prints once, 2 prints three
    ''' times, and a negative count prints nothing.
    ''' </summary>
    Public Sub PrintFormattedMessage(ByVal msg As String, Optional ByVal upperCase As Boolean = False,
          Optional ByVal timesToRepeat As Integer = 0, Optional ByVal textColor As ConsoleColor = ConsoleColor.Green)
        ' Saved so the console gets its earlier color back after printing.
        Dim saveConsoleColor As ConsoleColor = Console.ForegroundColor
        Console.ForegroundColor = textColor
        For i As Integer = 0 To timesToRepeat
            Console.WriteLine(msg)
        Next
        Console.ForegroundColor = saveConsoleColor
    End Sub

End Module
