/*
 * Defines the bit values for the category fields of the Construction, Object and Room catalogs,
 * and turns one raw field value back into a display name. In each flags enum every member has its
 * own bit, so a single field could hold several categories. The two sub-category enums use 64-bit
 * ulong storage because their bits go past bit 31. The static Convert methods compare the raw uint
 * or ulong field for exact equality against the members of one enum and return the member name or
 * a short label. Zero, unlisted values and any mix of more than one bit all give "Unknown". The
 * class holds no state, so the methods can be called in any order.
 */
using System;

namespace S3PIWrapper.Catalog
{
    /// <summary>
    /// SortFlags has no instance members. It only groups the nested enums and static converters,
    /// which callers reach as SortFlags.BuildFlags or SortFlags.ConvertBuildFlagsToString.
    /// CustomSortFlags.Build is 0 and has no Flags attribute, so it can be detected only by
    /// comparing a field to zero; a bitwise AND with it always gives 0.
    /// </summary>
    public class SortFlags
    {
        #region BuildFlags
        /// <summary>
        /// Flag Summary for the Category field in Construction Catalog
        /// </summary>
        [FlagsAttribute]
        public enum BuildFlags : uint
        {
            /// <summary>
            /// Doors
            /// </summary>
            Doors = 2,
            /// <summary>
            /// Windows
            /// </summary>
            Windows = 4,
            /// <summary>
            /// Fences
            /// </summary>
            Fences = 8,
            /// <summary>
            /// Columns
            /// </summary>
            Columns = 16,
            /// <summary>
            /// Community
            /// </summary>
            Community = 32,
            /// <summary>
            /// Fireplaces
            /// </summary>
            Fireplaces = 64,
            /// <summary>
            /// Arches
            /// </summary>
            Arches = 256,
            /// <summary>
            /// Groundcover
            /// </summary>
            Groundcover = 512,
            /// <summary>
            /// Plants
            /// </summary>
            Plants = 1024,
            /// <summary>
            /// Trees
            /// </summary>
            Trees = 2048,
            /// <summary>
            /// Rugs
            /// </summary>
            Rugs = 4096,
            /// <summary>
            /// Rocks
            /// </summary>
            Rocks = 8192,
        }
        #endregion

        #region CustomSortFlags
        /// <summary>
        /// Flag Summary for the Custom Sort Flags field in Constuction Catalog
        /// </summary>
        public enum CustomSortFlags : uint
        {
            /// <summary>
            /// Build objects, Wall, Floor, Pool etc like objects are flagged with Build
            /// to distinguish them from the usual object found in Advanced build mode.
            /// </summary>
            Build = 0x00000000,
        }
        #endregion

        #region FunctionFlags
        /// <summary>
        /// Flag Summary for the Category field in Object Catalog
        /// </summary>
        [FlagsAttribute]
        public enum FunctionFlags : uint
        {
            /// <summary>
            /// FunctionFlags skips the values 1, 16 and 1024. A field equal to one of them has no
            /// member, and ConvertCategoryFlagsToString returns "Unknown" for it.
            /// </summary>
            Appliances = 2,
            Electronics = 4,
            Entertainment = 8,
            Lighting = 32,
            Plumbing = 64,
            Decor = 128,
            Children = 256,
            Storage = 512,
            Comfort = 2048,
            Surfaces = 4096,
            Vehicles = 8192,
            /// <summary>
            /// Debug is bit 30 (0x40000000 = 1073741824), far above Vehicles at bit 13, yet it
            /// still fits the uint base type, so FunctionFlags needs no wider storage.
            /// </summary>
            Debug  = 0x40000000,
            
        }
        #endregion

        #region FunctionSubFlags
        /// <summary>
        /// Object catalog sub-categories with one bit per member. The highest is Rugs at bit 61
        /// (0x2000000000000000), which is why the base type is ulong. MiscellaneousSurfaces (bit
        /// 59) is declared after Rugs; declaration order has no effect on the values.
        /// ConvertCategorySubFlagsToString is the matching converter, and values from this enum
        /// must not be decoded with the RoomSubFlags converter.
        /// </summary>
        [FlagsAttribute]
        public enum FunctionSubFlags :ulong
        {
            /// <summary>
            /// Miscellaneous Appliances
            /// </summary>
            MiscellaneousAppliances = 0x0002,
            /// <summary>
            /// Small Appliances
            /// </summary>
            SmallAppliances = 0x0004,
            /// <summary>
            /// Large Appliances
            /// </summary>
            LargeAppliances = 0x0008,
            /// <summary>
            /// TVs
            /// </summary>
            TVs = 0x00000080,
            /// <summary>
            /// Miscellaneous Electronics
            /// </summary>
            MiscellaneousElectronics = 0x00000100,
            /// <summary>
            /// Audio
            /// </summary>
            Audio = 0x00000400,
            /// <summary>
            /// Computers
            /// </summary>
            Computers = 0x00000800,
            /// <summary>
            /// Hobbies And Skills
            /// </summary>
            HobbiesAndSkills = 0x00001000,
            /// <summary>
            /// Sporting Goods
            /// </summary>
            SportingGoods = 0x00002000,
            /// <summary>
            /// Living Chairs
            /// </summary>
            LivingChairs = 0x00004000,
            /// <summary>
            /// Parties
            /// </summary>
            Parties = 0x00020000,
            /// <summary>
            /// Misc Entertainment
            /// </summary>
            MiscellaneousEntertainment = 0x00040000,
            /// <summary>
            /// Ceiling Lights
            /// </summary>
            CeilingLights = 0x00080000,
            /// <summary>
            /// Floor Lamps
            /// </summary>
            FloorLamps = 0x00100000,
            /// <summary>
            /// Table Lamps
            /// </summary>
            TableLamps = 0x00200000,
            /// <summary>
            /// Wall Lamps
            /// </summary>
            WallLamps = 0x00400000,
            /// <summary>
            /// Outdoor Lighting
            /// </summary>
            OutdoorLights = 0x00800000,
            /// <summary>
            /// Lounge Chairs
            /// </summary>
            LoungeChairs = 0x1000000,
            /// <summary>
            /// Sinks
            /// </summary>
            Sinks = 0x02000000,
            /// <summary>
            /// Toilets
            /// </summary>
            Toilets = 0x04000000,
            /// <summary>
            /// Showers And Tubs
            /// </summary>
            ShowersAndTubs = 0x08000000,
            /// <summary>
            /// Misc Decor
            /// </summary>
            MiscellaneousDecor = 0x10000000,
            /// <summary>
            /// Paintings And Posters
            /// </summary>
            PaintingsAndPosters = 0x40000000,
            /// <summary>
            /// Sculptures
            /// </summary>
            Sculptures = 0x80000000,
            /// <summary>
            /// Mirrors
            /// </summary>
            Mirrors = 0x100000000,
            /// <summary>
            /// Bookshelves
            /// </summary>
            Bookshelves = 0x000800000000,
            /// <summary>
            /// Dressers
            /// </summary>
            Dressers = 0x002000000000,
            /// <summary>
            /// Dinning Chairs
            /// </summary>
            DiningChairs = 0x004000000000,
            /// <summary>
            /// Sofas
            /// </summary>
            SofasAndLoveseats = 0x008000000000,
            /// <summary>
            /// Misc Comfort
            /// </summary>
            MiscellaneousComfort = 0x010000000000,
            /// <summary>
            /// Beds
            /// </summary>
            Beds = 0x040000000000,
            /// <summary>
            /// Coffee Tables
            /// </summary>
            CoffeeTables = 0x100000000000,
            /// <summary>
            /// Counters
            /// </summary>
            Counters = 0x200000000000,
            /// <summary>
            /// Desks 
            /// </summary>
            Desks = 0x400000000000,
            /// <summary>
            /// End Tables
            /// </summary>
            EndTables = 0x800000000000,
            /// <summary>
            /// Dinning Tables
            /// </summary>
            DiningTables = 0x1000000000000,
            /// <summary>
            /// Miscellaneous Furniture Aka Garden Seatings
            /// </summary>
            Furniture = 0x2000000000000,
            /// <summary>
            /// Toys
            /// </summary>
            Toys = 0x4000000000000,
            /// <summary>
            /// Cars
            /// </summary>
            Cars = 0x8000000000000,
            /// <summary>
            /// Bicycles
            /// </summary>
            Bicycles = 0x10000000000000,
            /// <summary>
            /// Cabinets
            /// </summary>
            Cabinets = 0x20000000000000,
            /// <summary>
            /// Curtains and Blinds
            /// </summary>
            CurtainsAndBlinds = 0x40000000000000,
            /// <summary>
            /// Miscellaneous Kids
            /// </summary>
            MiscellaneousKids = 0x80000000000000,
            /// <summary>
            /// Carpets
            /// </summary>
            Rugs = 0x2000000000000000,
            /// <summary>
            /// Misc Surfaces
            /// </summary>
            MiscellaneousSurfaces= 0x800000000000000,
        }
        #endregion

        #region RoomFlags
        /// <summary>
        /// Flag Summary for the Room Flags field in Room Catalog
        /// </summary>
        [FlagsAttribute]
        public enum RoomFlags : uint
        {
            /// <summary>
            /// Living Room
            /// </summary>
            LivingRoom = 2,
            /// <summary>
            /// Dining Room
            /// </summary>
            DiningRoom = 4,
            /// <summary>
            /// Kitchen
            /// </summary>
            Kitchen = 8,
            /// <summary>
            /// Kid Bedroom
            /// </summary>
            KidBedroom = 16,
            /// <summary>
            /// Bathroom
            /// </summary>
            Bathroom = 32,
            /// <summary>
            /// Bedroom
            /// </summary>
            Bedroom = 64,
            /// <summary>
            /// Study
            /// </summary>
            Study = 128,
            /// <summary>
            /// Outdoors
            /// </summary>
            Outdoors = 256,
            /// <summary>
            /// Community
            /// </summary>
            Community = 512,
            /// <summary>
            /// Residential
            /// </summary>
            Residential = 1024,
            /// <summary>
            /// Pool
            /// </summary>
            Pool = 2048,
        }
        #endregion

        #region RoomSubFlags
        /// <summary>
        /// Flag Summary for the Room Sub Flags field in Room Catalog
        /// </summary>
        [FlagsAttribute]
        public enum RoomSubFlags : ulong
        {
            
            /// <summary>
            /// Room sub-category bits run from bit 1 (Dishwashers = 2) to bit 57 (Rugs). Bits 0, 8,
            /// 9 and 41 have no member, so a field holding only one of them maps to "Unknown".
            /// </summary>
            Dishwashers =0x0000000000000002,
            SmallAppliances =0x0000000000000004,
            Refrigerators =0x0000000000000008,
            TrashCans =0x0000000000000010,
            Alarms =0x0000000000000020,
            Phones =0x0000000000000040,
            TVs =0x0000000000000080,
            Stereo =0x0000000000000400,
            Computers =0x0000000000000800,
            Hobbies =0x0000000000001000,
            Fitness =0x0000000000002000,
            LoungeChair =0x0000000000004000,
            DeskChair =0x0000000000008000,
            Stoves =0x0000000000010000,
            Grills =0x0000000000020000,
            Bicycle =0x0000000000040000,
            CeilingLights =0x0000000000080000,
            FloorLamps =0x0000000000100000,
            TableLamps =0x0000000000200000,
            WallLamps =0x0000000000400000,
            OutdoorLighting =0x0000000000800000,
            /// <summary>
            /// Showers is 0x01000000, the same value that means LoungeChairs in FunctionSubFlags,
            /// so a raw sub-category value only makes sense together with the catalog it came from.
            /// </summary>
            Showers =0x0000000001000000,
            Sinks =0x0000000002000000,
            Toilets =0x0000000004000000,
            Tubs =0x0000000008000000,
            MiscBathroom =0x0000000010000000,
            OutdoorSculpture =0x0000000020000000,
            Paintings =0x0000000040000000,
            Plants =0x0000000080000000,
            /// <summary>
            /// From Mirrors onward the values exceed 32 bits (Mirrors = 0x100000000 = 2^32). That
            /// is why this enum and ConvertRoomSubFlagsToString use ulong; cutting the field to
            /// uint would lose every member from here down.
            /// </summary>
            Mirrors=0x0000000100000000,
            VideoGames=0x0000000200000000,
            KidsPaintings=0x0000000400000000,
            Bookshelves=0x0000000800000000,
            /// <summary>
            /// Many members share bit positions with the like-named FunctionSubFlags members: the
            /// lamps, Sinks, Toilets, Mirrors, Bookshelves, Beds, Desks and Toys, for example.
            /// Cabinets (bit 36 here, bit 53 there) and Rugs (bit 57 here, bit 61 there) differ, so
            /// names cannot be carried across the two enums by value.
            /// </summary>
            Cabinets=0x0000001000000000,
            Dressers=0x0000002000000000,
            DiningChairs=0x0000004000000000,
            Sofas=0x0000008000000000,
            OutdoorSeating=0x0000010000000000,
            Beds=0x0000040000000000,
            Barstools=0x0000080000000000,
            CoffeeTables=0x0000100000000000,
            Counters=0x0000200000000000,
            Desks = 0x0000400000000000,
            EndTables = 0x0000800000000000,
            DiningTables = 0x0001000000000000,
            Baby = 0x0002000000000000,
            Toys = 0x0004000000000000,
            Garage = 0x0008000000000000,
            Bars = 0x0010000000000000,
            Clocks = 0x0020000000000000,
            CurtainsAndBlinds = 0x0040000000000000,
            KidsSculptures = 0x0080000000000000,
            MiscSculptures = 0x0100000000000000,
            /// <summary>
            /// Rugs is the highest member, at bit 57 (0x0200000000000000); bits 58 to 63 have no
            /// member.
            /// </summary>
            Rugs = 0x0200000000000000,
            
        }
        #endregion
        /// <summary>
        /// Returns the name matching the category flags
        /// </summary>
        public static string ConvertBuildFlagsToString(uint BuildCategoryFlags)
        {
            // This is exact equality, not a bitwise test. A field carrying Doors and Windows
            // together (2 | 4 = 6) matches no case and falls to "Unknown", as does 0.
            switch (BuildCategoryFlags)
            {
                // For a value that equals one defined member, Enum.ToString returns the declared
                // name, so 2 gives "Doors". Renaming a member therefore changes the text shown.
                case (uint)BuildFlags.Doors: { return BuildFlags.Doors.ToString(); }
                case (uint)BuildFlags.Windows: { return BuildFlags.Windows.ToString(); }
                case (uint)BuildFlags.Fences: { return BuildFlags.Fences.ToString(); }
                case (uint)BuildFlags.Columns: { return BuildFlags.Columns.ToString(); }
                case (uint)BuildFlags.Community: { return BuildFlags.Community.ToString(); }
                case (uint)BuildFlags.Fireplaces: { return BuildFlags.Fireplaces.ToString(); }
                case (uint)BuildFlags.Arches: { return BuildFlags.Arches.ToString(); }
                case (uint)BuildFlags.Groundcover: { return BuildFlags.Groundcover.ToString(); }
                case (uint)BuildFlags.Plants: { return BuildFlags.Plants.ToString(); }
                case (uint)BuildFlags.Trees: { return BuildFlags.Trees.ToString(); }
                case (uint)BuildFlags.Rugs: { return BuildFlags.Rugs.ToString(); }
                case (uint)BuildFlags.Rocks: { return BuildFlags.Rocks.ToString(); }
                // Reached for 0, the unassigned bits 1 and 128, any value above 8192 that is not a
                // member, and every multi-bit combination.
                default:
                    return "Unknown";
            }
        }

        /// <summary>
        /// Converts Room flags into a readable name
        /// </summary>
        public static string ConvertRoomFlagsToString(uint RoomCategoryFlags)
        {
            // Same exact-match dispatch as ConvertBuildFlagsToString, so a room field listing
            // several rooms, such as Kitchen | Bathroom = 8 + 32 = 40, returns "Unknown".
            switch (RoomCategoryFlags)
            {
                // Three cases return shortened literals instead of the member name: LivingRoom (2)
                // gives "Living", DiningRoom (4) gives "Dining" and KidBedroom (16) gives "Kid".
                // The other cases use ToString and so follow any renaming of a member.
                case (uint)RoomFlags.LivingRoom: { return "Living"; }
                case (uint)RoomFlags.DiningRoom: { return "Dining"; }
                case (uint)RoomFlags.Kitchen: { return RoomFlags.Kitchen.ToString(); }
                case (uint)RoomFlags.KidBedroom: { return "Kid"; }
                case (uint)RoomFlags.Bathroom: { return RoomFlags.Bathroom.ToString(); }
                case (uint)RoomFlags.Bedroom: { return RoomFlags.Bedroom.ToString(); }
                case (uint)RoomFlags.Study: { return RoomFlags.Study.ToString(); }
                case (uint)RoomFlags.Outdoors: { return RoomFlags.Outdoors.ToString(); }
                case (uint)RoomFlags.Community: { return RoomFlags.Community.ToString(); }
                case (uint)RoomFlags.Residential: { return RoomFlags.Residential.ToString(); }
                case (uint)RoomFlags.Pool: { return RoomFlags.Pool.ToString(); }
                default:
                    return "Unknown";
            }
        }

        /// <summary>
        /// Maps one raw room sub-category value to its RoomSubFlags name. The parameter is ulong
        /// because the members from Mirrors upward sit above bit 31.
        /// </summary>
        public static string ConvertRoomSubFlagsToString(ulong RoomSubCategoryFlags)
        {
            // Exact 64-bit match: Sinks | Toilets (0x02000000 | 0x04000000 = 0x06000000) equals no
            // label and returns "Unknown".
            switch (RoomSubCategoryFlags)
            {
                // C# rejects two case labels with the same constant. A new RoomSubFlags member
                // that reuses an existing bit cannot be added to this switch alongside the old
                // one.
                case (ulong)RoomSubFlags.Dishwashers: { return RoomSubFlags.Dishwashers.ToString(); }
                case (ulong)RoomSubFlags.SmallAppliances: { return RoomSubFlags.SmallAppliances.ToString(); }
                case (ulong)RoomSubFlags.Refrigerators: { return RoomSubFlags.Refrigerators.ToString(); }
                case (ulong)RoomSubFlags.TrashCans: { return RoomSubFlags.TrashCans.ToString(); }
                case (ulong)RoomSubFlags.Alarms: { return RoomSubFlags.Alarms.ToString(); }
                case (ulong)RoomSubFlags.Phones: { return RoomSubFlags.Phones.ToString(); }
                case (ulong)RoomSubFlags.TVs: { return RoomSubFlags.TVs.ToString(); }
                case (ulong)RoomSubFlags.Stereo: { return RoomSubFlags.Stereo.ToString(); }
                case (ulong)RoomSubFlags.Computers: { return RoomSubFlags.Computers.ToString(); }
                case (ulong)RoomSubFlags.Hobbies: { return RoomSubFlags.Hobbies.ToString(); }
                case (ulong)RoomSubFlags.Fitness: { return RoomSubFlags.Fitness.ToString(); }
                case (ulong)RoomSubFlags.LoungeChair: { return RoomSubFlags.LoungeChair.ToString(); }
                case (ulong)RoomSubFlags.DeskChair: { return RoomSubFlags.DeskChair.ToString(); }
                case (ulong)RoomSubFlags.Stoves: { return RoomSubFlags.Stoves.ToString(); }
                case (ulong)RoomSubFlags.Grills: { return RoomSubFlags.Grills.ToString(); }
                case (ulong)RoomSubFlags.Bicycle: { return RoomSubFlags.Bicycle.ToString(); }
                case (ulong)RoomSubFlags.CeilingLights: { return RoomSubFlags.CeilingLights.ToString(); }
                case (ulong)RoomSubFlags.FloorLamps: { return RoomSubFlags.FloorLamps.ToString(); }
                case (ulong)RoomSubFlags.TableLamps: { return RoomSubFlags.TableLamps.ToString(); }
                case (ulong)RoomSubFlags.WallLamps: { return RoomSubFlags.WallLamps.ToString(); }
                case (ulong)RoomSubFlags.OutdoorLighting: { return RoomSubFlags.OutdoorLighting.ToString(); }
                case (ulong)RoomSubFlags.Showers: { return RoomSubFlags.Showers.ToString(); }
                case (ulong)RoomSubFlags.Sinks: { return RoomSubFlags.Sinks.ToString(); }
                case (ulong)RoomSubFlags.Toilets: { return RoomSubFlags.Toilets.ToString(); }
                case (ulong)RoomSubFlags.Tubs: { return RoomSubFlags.Tubs.ToString(); }
                case (ulong)RoomSubFlags.MiscBathroom: { return RoomSubFlags.MiscBathroom.ToString(); }
                case (ulong)RoomSubFlags.OutdoorSculpture: { return RoomSubFlags.OutdoorSculpture.ToString(); }
                case (ulong)RoomSubFlags.Paintings: { return RoomSubFlags.Paintings.ToString(); }
                case (ulong)RoomSubFlags.Plants: { return RoomSubFlags.Plants.ToString(); }
                // Cases from here on compare values of 2^32 and above, so a caller that passes a
                // value already cut to 32 bits can never reach them.
                case (ulong)RoomSubFlags.Mirrors: { return RoomSubFlags.Mirrors.ToString(); }
                case (ulong)RoomSubFlags.VideoGames: { return RoomSubFlags.VideoGames.ToString(); }
                case (ulong)RoomSubFlags.KidsPaintings: { return RoomSubFlags.KidsPaintings.ToString(); }
                case (ulong)RoomSubFlags.Bookshelves: { return RoomSubFlags.Bookshelves.ToString(); }
                case (ulong)RoomSubFlags.Cabinets: { return RoomSubFlags.Cabinets.ToString(); }
                case (ulong)RoomSubFlags.Dressers: { return RoomSubFlags.Dressers.ToString(); }
                case (ulong)RoomSubFlags.DiningChairs: { return RoomSubFlags.DiningChairs.ToString(); }
                case (ulong)RoomSubFlags.Sofas: { return RoomSubFlags.Sofas.ToString(); }
                case (ulong)RoomSubFlags.OutdoorSeating: { return RoomSubFlags.OutdoorSeating.ToString(); }
                case (ulong)RoomSubFlags.Beds: { return RoomSubFlags.Beds.ToString(); }
                case (ulong)RoomSubFlags.Barstools: { return RoomSubFlags.Barstools.ToString(); }
                case (ulong)RoomSubFlags.CoffeeTables: { return RoomSubFlags.CoffeeTables.ToString(); }
                case (ulong)RoomSubFlags.Counters: { return RoomSubFlags.Counters.ToString(); }
                case (ulong)RoomSubFlags.Desks: { return RoomSubFlags.Desks.ToString(); }
                case (ulong)RoomSubFlags.EndTables: { return RoomSubFlags.EndTables.ToString(); }
                case (ulong)RoomSubFlags.DiningTables:  return RoomSubFlags.DiningTables.ToString(); 
                case (ulong)RoomSubFlags.Baby: { return RoomSubFlags.Baby.ToString(); }
                case (ulong)RoomSubFlags.Toys: { return RoomSubFlags.Toys.ToString(); }
                case (ulong)RoomSubFlags.Garage: { return RoomSubFlags.Garage.ToString(); }
                case (ulong)RoomSubFlags.Bars: { return RoomSubFlags.Bars.ToString(); }
                case (ulong)RoomSubFlags.Clocks: { return RoomSubFlags.Clocks.ToString(); }
                case (ulong)RoomSubFlags.CurtainsAndBlinds: { return RoomSubFlags.CurtainsAndBlinds.ToString(); }
                case (ulong)RoomSubFlags.KidsSculptures: { return RoomSubFlags.KidsSculptures.ToString(); }
                case (ulong)RoomSubFlags.MiscSculptures: { return RoomSubFlags.MiscSculptures.ToString(); }
                case (ulong)RoomSubFlags.Rugs: { return RoomSubFlags.Rugs.ToString(); }
                
                // Also reached for the unassigned bits 0, 8, 9, 41 and 58 to 63.
                default:
                    return "Unknown";
            }
        }
        

        /// <summary>
        /// Converts Category Flags into a readable name
        /// </summary>
        public static string ConvertCategoryFlagsToString(uint FunctionCategoryFlags)
        {
            // Exact match on the raw uint. The top case is Debug at 0x40000000, and a field that
            // combines Debug with a category, such as 0x40000002, returns "Unknown".
            switch (FunctionCategoryFlags)
            {
                // Each non-default case returns its member's own name through ToString, so the
                // text matches the FunctionFlags identifier.
                case (uint)FunctionFlags.Appliances: return FunctionFlags.Appliances.ToString();
                case (uint)FunctionFlags.Electronics: return FunctionFlags.Electronics.ToString();
                case (uint)FunctionFlags.Entertainment: return FunctionFlags.Entertainment.ToString();
                case (uint)FunctionFlags.Lighting: return FunctionFlags.Lighting.ToString();
                case (uint)FunctionFlags.Plumbing: return FunctionFlags.Plumbing.ToString();
                case (uint)FunctionFlags.Decor: return FunctionFlags.Decor.ToString();
                case (uint)FunctionFlags.Children: return FunctionFlags.Children.ToString();
                case (uint)FunctionFlags.Storage: return FunctionFlags.Storage.ToString();
                case (uint)FunctionFlags.Comfort: return FunctionFlags.Comfort.ToString();
                case (uint)FunctionFlags.Surfaces: return FunctionFlags.Surfaces.ToString();
                case (uint)FunctionFlags.Vehicles: return FunctionFlags.Vehicles.ToString();
                case (uint)FunctionFlags.Debug: return FunctionFlags.Debug.ToString();
                // Also reached for 1, 16, 1024, and any value with more than one bit set.
                default:
                    return "Unknown";
            }
        }

        /// <summary>
        /// Converts Sub Category Flags into a readable name
        /// </summary>
        public static string ConvertCategorySubFlagsToString(ulong FunctionSubCategoryFlags)
        {
            // A value is named only when it equals exactly one FunctionSubFlags member, so both 0
            // and Sinks | Toilets (0x06000000) return "Unknown".
            switch (FunctionSubCategoryFlags)
            {
                // Callers must pass the full ulong field; the cases from Mirrors (0x100000000)
                // through Rugs (0x2000000000000000) test bits above 31.
                case (ulong)FunctionSubFlags.MiscellaneousAppliances: return FunctionSubFlags.MiscellaneousAppliances.ToString();
                case (ulong)FunctionSubFlags.SmallAppliances: return FunctionSubFlags.SmallAppliances.ToString();
                case (ulong)FunctionSubFlags.LargeAppliances: return FunctionSubFlags.LargeAppliances.ToString();
                case (ulong)FunctionSubFlags.TVs: return FunctionSubFlags.TVs.ToString();
                case (ulong)FunctionSubFlags.MiscellaneousElectronics: return FunctionSubFlags.MiscellaneousElectronics.ToString();
                case (ulong)FunctionSubFlags.Audio: return FunctionSubFlags.Audio.ToString();
                case (ulong)FunctionSubFlags.Computers: return FunctionSubFlags.Computers.ToString();
                case (ulong)FunctionSubFlags.HobbiesAndSkills: return FunctionSubFlags.HobbiesAndSkills.ToString();
                case (ulong)FunctionSubFlags.SportingGoods: return FunctionSubFlags.SportingGoods.ToString();
                case (ulong)FunctionSubFlags.LivingChairs: return FunctionSubFlags.LivingChairs.ToString();
                case (ulong)FunctionSubFlags.Parties: return FunctionSubFlags.Parties.ToString();
                case (ulong)FunctionSubFlags.MiscellaneousEntertainment: return FunctionSubFlags.MiscellaneousEntertainment.ToString();
                case (ulong)FunctionSubFlags.CeilingLights: return FunctionSubFlags.CeilingLights.ToString();
                case (ulong)FunctionSubFlags.FloorLamps: return FunctionSubFlags.FloorLamps.ToString();
                case (ulong)FunctionSubFlags.TableLamps: return FunctionSubFlags.TableLamps.ToString();
                case (ulong)FunctionSubFlags.WallLamps: return FunctionSubFlags.WallLamps.ToString();
                case (ulong)FunctionSubFlags.OutdoorLights: return FunctionSubFlags.OutdoorLights.ToString();
                case (ulong)FunctionSubFlags.LoungeChairs: return FunctionSubFlags.LoungeChairs.ToString();
                case (ulong)FunctionSubFlags.Sinks: return FunctionSubFlags.Sinks.ToString();
                case (ulong)FunctionSubFlags.Toilets: return FunctionSubFlags.Toilets.ToString();
                case (ulong)FunctionSubFlags.ShowersAndTubs: return FunctionSubFlags.ShowersAndTubs.ToString();
                case (ulong)FunctionSubFlags.MiscellaneousDecor: return FunctionSubFlags.MiscellaneousDecor.ToString();
                case (ulong)FunctionSubFlags.PaintingsAndPosters: return FunctionSubFlags.PaintingsAndPosters.ToString();
                case (ulong)FunctionSubFlags.Sculptures: return FunctionSubFlags.Sculptures.ToString();
                case (ulong)FunctionSubFlags.Mirrors: return FunctionSubFlags.Mirrors.ToString();
                case (ulong)FunctionSubFlags.Bookshelves: return FunctionSubFlags.Bookshelves.ToString();
                case (ulong)FunctionSubFlags.Dressers: return FunctionSubFlags.Dressers.ToString();
                case (ulong)FunctionSubFlags.DiningChairs: return FunctionSubFlags.DiningChairs.ToString();
                case (ulong)FunctionSubFlags.SofasAndLoveseats: return FunctionSubFlags.SofasAndLoveseats.ToString();
                case (ulong)FunctionSubFlags.MiscellaneousComfort: return FunctionSubFlags.MiscellaneousComfort.ToString();
                case (ulong)FunctionSubFlags.Beds: return FunctionSubFlags.Beds.ToString();
                case (ulong)FunctionSubFlags.CoffeeTables: return FunctionSubFlags.CoffeeTables.ToString();
                case (ulong)FunctionSubFlags.Counters: return FunctionSubFlags.Counters.ToString();
                case (ulong)FunctionSubFlags.Desks: return FunctionSubFlags.Desks.ToString();
                case (ulong)FunctionSubFlags.EndTables: return FunctionSubFlags.EndTables.ToString();
                case (ulong)FunctionSubFlags.DiningTables: return FunctionSubFlags.DiningTables.ToString();
                case (ulong)FunctionSubFlags.Furniture: return FunctionSubFlags.Furniture.ToString();
                case (ulong)FunctionSubFlags.Toys: return FunctionSubFlags.Toys.ToString();
                case (ulong)FunctionSubFlags.Cars: return FunctionSubFlags.Cars.ToString();
                case (ulong)FunctionSubFlags.Bicycles: return FunctionSubFlags.Bicycles.ToString();
                case (ulong)FunctionSubFlags.Cabinets: return FunctionSubFlags.Cabinets.ToString();
                case (ulong)FunctionSubFlags.CurtainsAndBlinds: return FunctionSubFlags.CurtainsAndBlinds.ToString();
                case (ulong)FunctionSubFlags.MiscellaneousKids: return FunctionSubFlags.MiscellaneousKids.ToString();
                // MiscellaneousSurfaces (bit 59) and Rugs (bit 61) come after MiscellaneousKids.
                // Case order does not change the result, because every label is a distinct
                // constant.
                case (ulong)FunctionSubFlags.MiscellaneousSurfaces: return FunctionSubFlags.MiscellaneousSurfaces.ToString();
                case (ulong)FunctionSubFlags.Rugs: return FunctionSubFlags.Rugs.ToString();
                // Also reached for unassigned positions such as bits 0, 4 to 6, 9 and 60.
                default:
                    return "Unknown";
            }
        }
    }
}
