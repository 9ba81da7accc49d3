static class Soap { public static void Listen() { } }
