namespace MineVex {
    /**
     * Holds a reference to another group "title" and if the referenced group should
     * be shown in disabled state.
     */
    public class GroupReference {
        /// <summary>
        /// Refers to another group by title only; resolution happens elsewhere.
        /// </summary>
        public string groupTitle;
        public bool disabled;

        public GroupReference() {
            
        }

        public GroupReference(string groupTitle, bool disabled) {
            this.groupTitle = groupTitle;
            this.disabled = disabled;
        }


    }
}
