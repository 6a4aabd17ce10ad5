/* Stand-in for Word's process: an executable named WINWORD that runs until it is killed. */
#include <unistd.h>

int main(void)
{
    for (;;) pause();
}
